/*
 * Tests two controls on Xamarin.Forms objects created directly in code. The constructor, which
 * xUnit runs before each test, calls TestPlatform.Init first. ValidatorBehavior checks an Entry's
 * text as it changes and reports each result through its command. BindablePicker keeps its items,
 * selected index and selected value consistent in both directions.
 */
using System.Collections.Generic;
using PRINETOR.Xamarin.Behaviors;
using PRINETOR.Xamarin.Controls;
using PRINETOR.Xamarin.DTOs;
using Xamarin.Forms;
using Xunit;

namespace SS.Xamarin.Tests
{
    public class ControlTests
    {
        public ControlTests()
        {
            TestPlatform.Init();
        }

        [Fact]
        public void ValidatorBehaviorAcceptsAndRefusesEntryText()
        {
            var results = new List<bool>();
            var behavior = new ValidatorBehavior
            {
                IsRequire = true,
                IsLength = true,
                MinLength = 2,
                MaxLength = 5,
                IsValidCommand = new Command(valid => results.Add((bool)valid))
            };
            var entry = new Entry();
            entry.Behaviors.Add(behavior);

            // With MinLength 2 and MaxLength 5 both ends count: 5 and 2 characters pass, 6 and 1
            // fail, and empty fails the required rule.
            entry.Text = "abcde";
            Assert.True(behavior.IsValid);
            entry.Text = "abcdef";
            Assert.False(behavior.IsValid);
            entry.Text = "ab";
            Assert.True(behavior.IsValid);
            entry.Text = "a";
            Assert.False(behavior.IsValid);
            entry.Text = "";
            Assert.False(behavior.IsValid);
            // Each text change runs the command once, with that change's result.
            Assert.Equal(new[] { true, false, true, false, false }, results);

            // After removal, text changes are no longer checked: IsValid keeps its last value and
            // the command is not run.
            entry.Behaviors.Remove(behavior);
            entry.Text = "abc";
            Assert.False(behavior.IsValid);
            Assert.Equal(5, results.Count);
        }

        [Fact]
        public void BindablePickerKeepsItemsSourceAndSelectedValueInStep()
        {
            var picker = new BindablePicker();
            var selected = new List<object>();
            picker.ValueSelected += (s, e) => selected.Add(e.SelectedItem);

            // A value set before the list arrives is matched once the list is there.
            picker.SelectedValue = "02";
            Assert.Equal(-1, picker.SelectedIndex);
            picker.ItemsSource = new List<ListItem>
            {
                new ListItem { Value = "01", Text = "Car" },
                new ListItem { Value = "02", Text = "Truck" },
                new ListItem { Value = "03", Text = "Motorcycle" },
            };
            Assert.Equal(new[] { "Car", "Truck", "Motorcycle" }, picker.Items);
            // The earlier value "02" is matched at index 1 once the list is set.
            Assert.Equal(1, picker.SelectedIndex);

            picker.SelectedIndex = 2;
            Assert.Equal("03", picker.SelectedValue);
            Assert.Equal("Motorcycle", picker.SelectedItem);

            picker.SelectedValue = "01";
            Assert.Equal(0, picker.SelectedIndex);
            // ValueSelected fired three times: for the matched "02" when the list arrived, for
            // index 2, and for the value "01".
            Assert.Equal(new object[] { "02", "03", "01" }, selected);

            picker.SelectedValue = "99";
            // A value not in the list clears the selection.
            Assert.Equal(-1, picker.SelectedIndex);
        }
    }
}
