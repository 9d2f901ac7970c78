/*
 * Checks the DTO layer's input patterns, validation-message formats and display properties. xUnit
 * runs the constructor before each test. It registers a translator that wraps every key in
 * brackets and fixes the culture to en-US. Translated words therefore appear as "[Key]" in the
 * expected strings, and numbers and dates format predictably.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using ALM.DTO;
using PELROBEX.DTO.DTOs;
using PRINETOR.Xamarin.Services;
using XLabs.Ioc;
using Xunit;

namespace ALM.DTO.Tests
{
    public class DtoTests
    {
        /// <summary>
        /// Get("Mile") returns "[Mile]", so every place a DTO translates text shows up in the
        /// asserted result.
        /// </summary>
        class KeyTranslate : ITranslate
        {
            public string Get(string text) { return "[" + text + "]"; }
        }

        public DtoTests()
        {
            var container = new SimpleContainer();
            container.Register<ITranslate>(new KeyTranslate());
            Resolver.SetResolver(container.GetResolver());
            // Setting both the current and the default thread culture makes threads started later
            // format the same way; the "," grouping and the "Mar" month name depend on en-US.
            CultureInfo.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("en-US");
            CultureInfo.DefaultThreadCurrentUICulture = new CultureInfo("en-US");
        }

        [Fact]
        public void ValidationRulesAcceptAndRefuseInput()
        {
            Assert.Matches(RegexPattern.MatchEmailPattern, "buyer.one@auction.example.com");
            Assert.DoesNotMatch(RegexPattern.MatchEmailPattern, "buyer.one@");
            Assert.Matches(RegexPattern.MatchMobilePattern, "0812345678");
            Assert.DoesNotMatch(RegexPattern.MatchMobilePattern, "081234567");
            Assert.Matches(RegexPattern.UserPattern, "Bidder01");
            Assert.DoesNotMatch(RegexPattern.UserPattern, "bidder 01");
            // The Thai pattern carries [max] and [nonplusmax] placeholders that must be replaced
            // before use; with 11 and 9 it accepts a leading + or 0 and refuses a bare 66 prefix.
            var thaiMobile = RegexPattern.MatchThaiMobilePattern.Replace("[max]", "11").Replace("[nonplusmax]", "9");
            Assert.Matches(thaiMobile, "+66812345678");
            Assert.Matches(thaiMobile, "0812345678");
            Assert.DoesNotMatch(thaiMobile, "66812345678");
            // First0 strips the leading zero, turning "0812345678" into "812345678".
            Assert.Equal("812345678", Regex.Replace("0812345678", RegexPattern.First0, ""));

            // The refusal messages carry the code, the table and field, and the limits.
            Assert.Equal("ALL011$SU_USER$UserCode|UserCode",
                string.Format(ValidationStandardDTOMessage.NotNullValidator, null, "UserCode", "SU_USER"));
            // Under en-US the length limit 1000 prints with grouping as "1,000", while 5 prints as
            // "5".
            Assert.Equal("ALL010$SU_USER$Address|Address|1,000|5",
                string.Format(ValidationStandardDTOMessage.StringLengthValidator, null, "Address", "SU_USER", 1000, null, 5));
            // Decimal limits print with two places: 1.5m becomes "1.50" and 2500m becomes
            // "2,500.00".
            Assert.Equal("ALL012$IN_LOT$Price|Price|1.50|2,500.00",
                string.Format(ValidationStandardDTOMessage.RangeDecimal2Validator, null, "Price", "IN_LOT", 1.5m, null, 2500m));
        }

        [Fact]
        public void ProductDetailFormatsPricesAndDates()
        {
            var product = new ProductDetailDTO
            {
                StockMiles = "123456",
                PaidAmount = 25000m,
                PriceInfos = new List<JobCostDTO> { new JobCostDTO { NetAmount = 1200.4m }, new JobCostDTO { NetAmount = 300m } },
                TaxdiscExpireDate = new DateTime(2024, 3, 5),
                AuctionEventDate = new DateTime(2024, 11, 20),
            };
            Assert.Equal("[Mile]: 123,456", product.DisplayMiles);
            Assert.Equal("25,000", product.PaidAmountFormat);
            // OverallPrice sums the NetAmount of the PriceInfos: 1200.4 + 300 = 1500.4, which
            // OverallPriceFormat shows as "1,500" with no decimals.
            Assert.Equal(1500.4m, product.OverallPrice);
            Assert.Equal("1,500", product.OverallPriceFormat);
            Assert.Equal("[TaxdiscExpiryDate]: 5 Mar 2024", product.DisplayTaxdiscExpireDate);
            Assert.Equal("20 Nov 2024", product.DisplayAuctionEventDate);

            // A typed proxy price is read through PRINETOR.Core and clamped to MaxProxyLength nines.
            var changed = new List<string>();
            // Collects each raised property name, to prove that the proxy-price setter notifies
            // bindings.
            product.PropertyChanged += (s, e) => changed.Add(e.PropertyName);
            product.UserProxyPrice = "12,500";
            Assert.Equal(12500m, product.ProxyPrice);
            Assert.Equal("12,500", product.UserProxyPrice);
            // A MaxProxyLength of 4 caps the price at 9999, so typing "12500" stores 9999.
            product.MaxProxyLength = 4;
            product.UserProxyPrice = "12500";
            Assert.Equal(9999m, product.ProxyPrice);
            // Text that does not parse sets ProxyPrice to null and reads back as an empty string.
            product.UserProxyPrice = "not a price";
            Assert.Null(product.ProxyPrice);
            Assert.Equal(string.Empty, product.UserProxyPrice);
            Assert.Contains("UserProxyPrice", changed);
        }

        [Fact]
        public void AuctionHistoryShowsDateAndItemCount()
        {
            var history = new AuctionHistoryDTO { AuctionEventDate = new DateTime(2020, 3, 5), CountItem = 3 };
            // The history date uses the full month name, unlike the abbreviated month in product
            // detail, and the item label is the translated key.
            Assert.Equal("5 March 2020 (3 [LblItem])", history.DisplayDate);
        }
    }
}
