/*
 * Shows messages as a stack of grid rows kept in step with an ObservableCollection, with the
 * newest item at the top. The ItemsSource setter hooks the collection's change event, whose
 * handler adds, removes or clears rows, and row positions are mirrored so item i sits at child
 * Count-1-i.
 */
using CYNENOR.LiveBid.Bidder.Contract.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Mobile.UserControls
{
	public partial class MessageView : StackLayout
	{
		public bool IsFirstLoaded { get; set; } 


		private IList<MessageViewItem> itemsSource;
		/// <summary>
		/// Only an ObservableCollection is tracked; any other list is stored but never turned into
		/// rows.
		/// </summary>
		public IList<MessageViewItem> ItemsSource
		{
			get { return itemsSource; }
			set
			{
				itemsSource = value;
				if (value is ObservableCollection<MessageViewItem>)
				{
					((ObservableCollection<MessageViewItem>)value).CollectionChanged += DetailsView_CollectionChanged;
				}
			}
		}

		private void DetailsView_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			if (e.Action == NotifyCollectionChangedAction.Add)
			{
				createRow(e.NewStartingIndex);
			}
			else if (e.Action == NotifyCollectionChangedAction.Remove)
			{
				removeRow(e.OldStartingIndex);
			}
			else if (e.Action == NotifyCollectionChangedAction.Reset)
			{
				// Reset carries no indexes, so every child is removed. Each call maps i to
				// Count-1-i against the current child count: with 3 rows, i=2 removes child 0,
				// then i=1 with 2 rows removes child 0 again, until none remain.
				for (int i = ctlDetailData.Children.Count - 1; i >= 0; i--)
				{
					removeRow(i);
				}
			}
		}


		public MessageView()
		{
			InitializeComponent();

			this.IsFirstLoaded = true;

			this.ItemsSource = new ObservableCollection<MessageViewItem>();
		}


		/// <summary>
		/// Builds one row with a 170-wide header column only when Header is non-empty, then a
		/// detail column at column 0 or 1 to match. A non-empty MessageColorHex colours both
		/// labels.
		/// </summary>
		private void createRow(int currentIndex)
		{
			MessageViewItem item = ItemsSource[currentIndex];

			bool isHaveMessageColorHex = false;
			if (!String.IsNullOrEmpty(item.MessageColorHex))
			{
				isHaveMessageColorHex = true;
			}

			Grid template = new Grid {};

			var columnIndex = 0;

			if (!String.IsNullOrEmpty(item.Header))
			{
				template.ColumnDefinitions.Add(new ColumnDefinition { Width = 170 });

				var lblHeader = new Label
				{
					HorizontalOptions = LayoutOptions.Start,
					VerticalOptions = LayoutOptions.Start,
					FontSize = 18,
					Text = item.Header,
					Padding = new Thickness(2, 2, 2, 2)
				};

				lblHeader.SetValue(Grid.RowProperty, 0);
				lblHeader.SetValue(Grid.ColumnProperty, columnIndex++);

				if (isHaveMessageColorHex == true)
				{
					lblHeader.TextColor = Color.FromHex(item.MessageColorHex);
				}

				template.Children.Add(lblHeader);
			}

			template.ColumnDefinitions.Add(new ColumnDefinition { });

			var lblDetail = new Label
			{
				HorizontalOptions = LayoutOptions.StartAndExpand,
				VerticalOptions = LayoutOptions.Start,
				FontSize = 18,
				Text = item.Detail
			};

			lblDetail.Margin = new Thickness{Top = 2, Left =2, Right = 2};

			lblDetail.SetValue(Grid.RowProperty, 0);
			lblDetail.SetValue(Grid.ColumnProperty,  columnIndex);

			if (isHaveMessageColorHex == true)
			{
				lblDetail.TextColor = Color.FromHex(item.MessageColorHex);
			}

			template.Children.Add(lblDetail);
			
			// Inserts at the mirrored position; for example, adding a fourth item at index 3 gives
			// 4-1-3 = 0, so its row goes to the top.
			this.ctlDetailData.Children.Insert(ItemsSource.Count - 1 - currentIndex, template);
		}

		private void removeRow(int index)
		{
			this.ctlDetailData.Children.RemoveAt(this.ctlDetailData.Children.Count - 1 - index);
		}
	}
}
