using Xamarin.Forms;

namespace PRINETOR.Xamarin.Controls
{
	/// <summary>
	/// Base class for cells, override InitializeCell() method and SetupCell(bool) method
	/// </summary>
	public abstract class FastCell : ViewCell
	{	
		/// <summary>
		/// If and number of columns greater than 1 is specified in the ListView the BindingContext of the cell will sometimes be changed.
		/// To access the original object this is the field that holds it
		/// </summary>
		public object OriginalBindingContext;

		/// <summary>
		/// Gets a value indicating whether this <see cref="PRINETOR.Xamarin.Controls.FastCell"/> is initialized.
		/// </summary>
		/// <value><c>true</c> if is initialized; otherwise, <c>false</c>.</value>
		public bool IsInitialized { get; private set; }
		
		/// <summary>
		/// Initialize subviews and setup controls without the BindingContext
		/// </summary>
		protected abstract void InitializeCell ();
		
		/// <summary>
		/// Executed every time a new BindingContext is available (not null)
		/// Must be a method because C# does not currently support overloading the properties
		/// </summary>
		protected abstract void SetupCell (bool isRecycled);

		/// <summary>
		/// Call this until all controls are initialized
		/// </summary>
		public void PrepareCell ()
		{
			// Controls are built first so SetupCell can fill them.
			InitializeCell ();

			if (base.BindingContext != null)
				SetupCell (false);

			// Set last, so context changes during setup do not call SetupCell(true) early.
			IsInitialized = true;
		}

		/// <summary>
		/// Used to detect if the cell has been recycled and has a new BindingContext
		/// </summary>
		protected override void OnBindingContextChanged ()
		{
			base.OnBindingContextChanged ();
			// Before PrepareCell, context changes are ignored; after it, every change to a
			// non-null context calls SetupCell(true).
			if (IsInitialized && base.BindingContext != null)
			{
				SetupCell (true);
			}
		}
	}
}
