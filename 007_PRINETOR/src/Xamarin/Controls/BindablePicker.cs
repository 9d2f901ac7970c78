/*
 * Shows a list of ListItem entries in a picker by their Text and keeps three views of the choice
 * in step: the row index, the chosen Text in SelectedItem and the chosen Value in SelectedValue.
 * When the user picks a row, the SelectedIndexChanged handler copies that entry's Text and Value
 * into the bindable properties. When SelectedValue or ItemsSource changes,
 * InternalUpdateSelectedIndex searches the list for the value and moves the row index to match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using PRINETOR.Xamarin.DTOs;
using System.Collections;
using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
	public class BindablePicker : Picker
	{
		/// <summary>
		/// Each change rebuilds Items from the entries' Text in list order, so row i always stands
		/// for ItemsSource[i].
		/// </summary>
		public static readonly BindableProperty ItemsSourceProperty = BindableProperty.Create("ItemsSource", typeof(List<ListItem>), typeof(BindablePicker), default(List<ListItem>), BindingMode.OneWay, propertyChanged: OnItemsSourceChanged);

		public static readonly BindableProperty SelectedItemProperty = BindableProperty.Create("SelectedItem", typeof(IEnumerable), typeof(BindablePicker), default(IEnumerable), BindingMode.TwoWay);

		/// <summary>
		/// Its change callback raises ValueSelected and then re-syncs the row index.
		/// </summary>
		public static readonly BindableProperty SelectedValueProperty = BindableProperty.Create("SelectedValue", typeof(IEnumerable), typeof(BindablePicker), default(IEnumerable), BindingMode.TwoWay, propertyChanged: OnSelectedValueChanged);
		public static readonly BindableProperty TextColorProperty = BindableProperty.Create<BindablePicker, Color>(p => p.TextColor, default(Color), BindingMode.OneWay);
		public static readonly BindableProperty BackgroundColorProperty = BindableProperty.Create<BindablePicker, Color>(p => p.BackgroundColor, default(Color), BindingMode.OneWay);
		public static readonly BindableProperty PlaceHolderProperty = BindableProperty.Create<BindablePicker, string>(p => p.PlaceHolder, string.Empty, BindingMode.OneWay);
		public Color TextColor
		{
			get { return (Color)GetValue(TextColorProperty); }
			set { SetValue(TextColorProperty, value); }
		}
		public string PlaceHolder
		{
			get { return (string)GetValue(PlaceHolderProperty); }
			set { SetValue(PlaceHolderProperty, value); }
		}
		public Color BackgroundColor
		{
			get { return (Color)GetValue(BackgroundColorProperty); }
			set { SetValue(BackgroundColorProperty, value); }
		}
		public IList<ListItem> ItemsSource
		{
			get { return (List<ListItem>)GetValue(ItemsSourceProperty); }
			set { SetValue(ItemsSourceProperty, value); }
		}
		public object SelectedItem
		{
			get { return GetValue(SelectedItemProperty); }
			set
			{
				if (SelectedItem != value)
				{
					SetValue(SelectedItemProperty, value);
				}
			}
		}
		public object SelectedValue
		{
			get { return GetValue(SelectedValueProperty); }
			set
			{

				if (SelectedValue != value)
				{
					SetValue(SelectedValueProperty, value);
					InternalUpdateSelectedIndex();
				}
			}
		}

		public event EventHandler<SelectedItemChangedEventArgs> ValueSelected;

		public BindablePicker()
		{
			// On iOS the control is given a fixed height request of 60.
			if (Device.OS == TargetPlatform.iOS)
			{
				HeightRequest = 60;
			}
			SelectedIndexChanged += (o, e) =>
			{
				// Skips when nothing is selected, no list is bound, or the list is empty.
				if (SelectedIndex < 0 || ItemsSource == null || !ItemsSource.GetEnumerator().MoveNext()) return;

				var i = 0;
				// Walks by position: with entries A:1 and B:2, picking row 1 sets SelectedItem to
				// "B" and SelectedValue to 2.
				foreach (var item in ItemsSource)
				{
					if (i == SelectedIndex)
					{
						SelectedItem = item.Text;
						SelectedValue = item.Value;
						return;
					}
					i = i + 1;
				}
			};
		}

		private void InternalUpdateSelectedIndex()
		{
			// Stays -1, which clears the row, when no list is bound or no entry's Value matches.
			int index = -1;
			if (ItemsSource != null)
			{
				int i = 0;
				foreach (var item in ItemsSource)
				{
					// The first matching entry wins if several share a Value.
					if (item != null && item.Value.Equals(SelectedValue))
					{
						index = i;
						break;
					}
					i++;
				}
			}

			SelectedIndex = index;
		}

		private static void OnItemsSourceChanged(BindableObject bindable, object oldValue, object newValue)
		{
			var picker = (BindablePicker)bindable;

			// Replacing a list with null keeps the rows already shown.
			if (Equals(newValue, null) && !Equals(oldValue, null)) return;

			picker.Items.Clear();

			if (!Equals(newValue, null))
			{
				foreach (var item in ((List<ListItem>)newValue).ToList())
				{
					picker.Items.Add(item.Text.ToString());
				}
			}
			// Lets a SelectedValue set before the list arrived select its row once the rows exist.
			picker.InternalUpdateSelectedIndex();
		}
		private static void OnSelectedValueChanged(BindableObject bindable, object oldValue, object newValue)
		{
			var picker = (BindablePicker)bindable;

			// Handlers receive the new value before the row index is re-synced.
			if (picker.ValueSelected != null)
				picker.ValueSelected(picker, new SelectedItemChangedEventArgs(newValue));

			picker.InternalUpdateSelectedIndex();
		}
	}
}
