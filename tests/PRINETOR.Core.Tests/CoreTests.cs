/*
 * Tests PRINETOR.Core's string conversion extensions, the mapping between DataTable rows and
 * entity objects, and the change tracking of EntityBase. Lot is the test entity. Only its Plate
 * setter calls OnValueChanged, which is what marks a loaded Lot Modified.
 */
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using PRINETOR.Core;
using PRINETOR.Core.Entities;
using Xunit;

namespace PRINETOR.Core.Tests
{
    public enum Grade { None, A, B }

    public class Lot : EntityBase
    {
        private string plate;

        public long LotNo { get; set; }
        public decimal? Price { get; set; }
        public Grade Grade { get; set; }

        public string Plate
        {
            get { return plate; }
            set { plate = value; OnValueChanged(); }
        }
    }

    public class CoreTests
    {
        [Fact]
        public void TypeConverterParsesNumbersDatesAndEnumsOrFallsBack()
        {
            // "1,234" parses with its group separator, but ToShort of "1,000" gives null. 1000
            // fits in a short, so the comma is what makes that parse fail.
            Assert.Equal(1234, "1,234".ToInteger(0));
            Assert.Null("1,000".ToShort());
            Assert.Equal(-1, "abc".ToInteger(-1));
            Assert.Equal(12.5m, "12.5".ToDecimal(0m));
            Assert.Equal(new DateTime(2024, 3, 1), "01/03/2024".ToDate("dd/MM/yyyy"));
            // A leading space fails the exact format, which gives null rather than a trimmed
            // parse.
            Assert.Null(" 01/03/2024".ToDate("dd/MM/yyyy"));
            // th-TH uses the Buddhist calendar, so year 2567 is 2567 − 543 = 2024.
            Assert.Equal(new DateTime(2024, 3, 1), "01/03/2567".ToDate("dd/MM/yyyy", new CultureInfo("th-TH")));
            // Enum names match without regard to case. An unknown name gives the default,
            // Grade.None.
            Assert.Equal(Grade.B, "b".ToEnum<Grade>());
            Assert.Equal(Grade.None, "Z".ToEnum<Grade>());
        }

        [Fact]
        public void RowsBecomeObjectsAndObjectsBecomeRows()
        {
            var table = new DataTable();
            // The column types differ from the Lot properties on purpose: int becomes long, double
            // becomes decimal?, and int becomes Grade.
            table.Columns.Add("LotNo", typeof(int));
            table.Columns.Add("Price", typeof(double));
            table.Columns.Add("Grade", typeof(int));
            table.Columns.Add("Plate", typeof(string));
            table.Rows.Add(7, 1500.5, 2, "AB-1");
            // DBNull in a row becomes null on a nullable property.
            table.Rows.Add(8, DBNull.Value, 1, DBNull.Value);

            var lots = table.AsEnumerable<Lot>().ToList();

            Assert.Equal(7L, lots[0].LotNo);
            Assert.Equal(1500.5m, lots[0].Price);
            Assert.Equal(Grade.B, lots[0].Grade);
            Assert.Null(lots[1].Price);
            // Loaded objects start as Normal, not Added.
            Assert.All(lots, l => Assert.Equal(ObjectState.Normal, l.ObjectState));

            var back = lots.ToDataTable();
            // The Price column takes decimal, the underlying type of decimal?, rather than the
            // double it was loaded from.
            Assert.Equal(typeof(decimal), back.Columns["Price"].DataType);
            Assert.Equal("AB-1", back.Rows[0]["Plate"]);
            // A list of plain values round-trips through a single named column.
            Assert.Equal(new[] { 7L, 8L }, new[] { 7L, 8L }.ToDataTable("LotNo").AsEnumerable<long>());
        }

        [Fact]
        public void SelfTrackingEntityMarksAChangedProperty()
        {
            var table = new DataTable();
            table.Columns.Add("LotNo", typeof(long));
            table.Columns.Add("Plate", typeof(string));
            table.Rows.Add(7L, "AB-1");
            table.Rows.Add(8L, "CD-2");
            var lots = table.AsEnumerable<Lot>().ToList();
            // A separate copy of row 0, the baseline for the property-by-property comparison.
            var original = table.Rows[0].ToObject<Lot>();

            lots[0].Plate = "XY-9";
            lots[1].OnDeleted();

            Assert.Equal(ObjectState.Modified, lots[0].ObjectState);
            Assert.Equal(ObjectState.Added, new Lot { Plate = "new" }.ObjectState);
            Assert.Same(lots[0], Assert.Single(lots.GetChanged(ObjectState.Modified)));
            Assert.Same(lots[1], Assert.Single(lots.GetChanged(ObjectState.Deleted)));
            // GetChanged compares only the named properties. LotNo is equal, so only Plate is
            // reported, with its old and new values.
            var change = Assert.Single(lots[0].GetChanged(original, "Plate", "LotNo"));
            Assert.Equal("AB-1", change.OldValue);
            Assert.Equal("XY-9", change.NewValue);
            // "xy-9" against "XY-9" counts as no change, so the value comparison ignores case.
            Assert.Empty(lots[0].GetChanged(new Lot { LotNo = 7, Plate = "xy-9" }, "Plate", "LotNo"));
        }
    }
}
