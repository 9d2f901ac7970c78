/*
 * Validates an Entry's text each time it changes and publishes the result through the read-only
 * IsValid property and an optional command. Attaching subscribes to the entry's TextChanged event,
 * and detaching unsubscribes, so checks run only while the behavior is attached. The handler
 * applies the required check, then the length check, and then passes the resulting IsValid to the
 * command. The rule properties are bindable, and each text change reads their current values.
 */
using System;
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Behaviors
{
    public class ValidatorBehavior : Behavior<Entry>
    {
        /// <summary>
        /// Both length bounds register 0 as their bindable default, but the constructor replaces
        /// MaxLength's default with int.MaxValue.
        /// </summary>
        public static readonly BindableProperty MaxLengthProperty = BindableProperty.Create(nameof(MaxLength), typeof(int), typeof(ValidatorBehavior), 0, BindingMode.OneWay);
        public static readonly BindableProperty MinLengthProperty = BindableProperty.Create(nameof(MinLength), typeof(int), typeof(ValidatorBehavior), 0, BindingMode.OneWay);
        public static readonly BindableProperty IsLengthProperty = BindableProperty.Create(nameof(IsLength), typeof(bool), typeof(ValidatorBehavior), false, BindingMode.OneWay);
        public static readonly BindableProperty IsRequireProperty = BindableProperty.Create(nameof(IsRequire), typeof(bool), typeof(ValidatorBehavior), false, BindingMode.OneWay);

        /// <summary>
        /// Outside callers can only read IsValid: the private setter writes it through this key, so
        /// bindings can observe the value but not set it.
        /// </summary>
        private static readonly BindablePropertyKey IsValidPropertyKey = BindableProperty.CreateReadOnly(nameof(IsValid), typeof(bool), typeof(ValidatorBehavior), false, BindingMode.TwoWay);
        public static readonly BindableProperty IsValidProperty = IsValidPropertyKey.BindableProperty;
        public static readonly BindableProperty IsValidCommandProperty = BindableProperty.Create(nameof(IsValidCommand), typeof(Command), typeof(ValidatorBehavior), default(Command), BindingMode.OneWay);
        public static readonly BindableProperty InputConverterProperty = BindableProperty.Create(nameof(Converter), typeof(IValueConverter), typeof(ValidatorBehavior), default(IValueConverter), BindingMode.OneWay);

        public ValidatorBehavior()
        {
            // If MaxLength kept its registered default of 0, the length check would reject any
            // non-empty text. Setting int.MaxValue leaves only the minimum in effect until a
            // maximum is set.
            MaxLength = int.MaxValue;
            MinLength = 0;
        }

        public Command IsValidCommand
        {
            get { return (Command)GetValue(IsValidCommandProperty); }
            set { SetValue(IsValidCommandProperty, value); }
        }

        public IValueConverter Converter
        {
            get { return (IValueConverter)GetValue(InputConverterProperty); }
            set { SetValue(InputConverterProperty, value); }
        }


        public bool IsValid
        {
            get { return (bool)GetValue(IsValidProperty); }
            private set { SetValue(IsValidPropertyKey, value); }
        }

        public bool IsRequire
        {
            get { return (bool)GetValue(IsRequireProperty); }
            set { SetValue(IsRequireProperty, value); }
        }

        public bool IsLength
        {
            get { return (bool)GetValue(IsLengthProperty); }
            set { SetValue(IsLengthProperty, value); }
        }

        public int MaxLength
        {
            get { return (int)GetValue(MaxLengthProperty); }
            set { SetValue(MaxLengthProperty, value); }
        }

        public int MinLength
        {
            get { return (int)GetValue(MinLengthProperty); }
            set { SetValue(MinLengthProperty, value); }
        }

        protected override void OnAttachedTo(Entry bindable)
        {
            bindable.TextChanged += bindable_TextChanged;
        }

        /// <summary>
        /// If neither IsRequire nor IsLength is on, IsValid keeps its last value, which starts as
        /// false, and that value is still passed to the command.
        /// </summary>
        void bindable_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (IsRequire)
            {
                // Required means at least one character, so a whitespace-only string such as " "
                // passes.
                if (!string.IsNullOrEmpty(e.NewTextValue))
                {
                    IsValid = true;
                }
                else
                {
                    IsValid = false;
                }
            }

            // When the required check is on, the length check runs only after it has passed on this
            // text. Both bounds are inclusive: MinLength 2 and MaxLength
            // 5 accept 2 to 5 characters.
            if (IsLength && (!IsRequire || IsValid == true))
            {
                // Null text counts as length 0. For example, with MinLength 3 the text "ab" gives
                // 2, which is below 3, so IsValid becomes false.
                int length = e.NewTextValue == null ? 0 : e.NewTextValue.Length;
                if (length >= MinLength && length <= MaxLength)
                {
                    IsValid = true;
                }
                else
                {
                    IsValid = false;
                }
            }

            if (IsValidCommand != null)
            {
                // The command gets IsValid, boxed, as its parameter and runs on every text change,
                // whether or not the result changed.
                IsValidCommand.Execute(IsValid);
            }
        }

        protected override void OnDetachingFrom(Entry bindable)
        {
            // Unsubscribing here stops the entry from calling this handler after the behavior is
            // removed.
            bindable.TextChanged -= bindable_TextChanged;
        }
    }
}
