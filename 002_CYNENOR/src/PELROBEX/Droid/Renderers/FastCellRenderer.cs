/*
 * Android renderer for FastCell that reuses native row views through a per-parent FastCellCache. A
 * cached convertView is rebound to the incoming cell and returned as is. Otherwise a fresh cell of
 * the item's runtime type is built, prepared, rendered by the base ViewCellRenderer and registered
 * in the cache so later rows can recycle it.
 */
using System;
using Android.Content;
using Android.Views;
using PELROBEX.Droid.Renderers;
using PRINETOR.Xamarin.Controls;
using Xamarin.Forms;
using Xamarin.Forms.Platform.Android;
using AView = Android.Views.View;

[assembly: ExportRenderer(typeof(FastCell), typeof(FastCellRenderer))]
namespace PELROBEX.Droid.Renderers
{
    public class FastCellRenderer : ViewCellRenderer
    {
        protected override AView GetCellCore(Cell item, AView convertView, ViewGroup parent, Context context)
        {
            var cache = FastCellCache.Instance.GetCellCache(parent);
            var mCell = item as FastCell;

            // Recycling needs a convertView that this parent's cache knows; any other view falls
            // through and is replaced by a newly rendered one.
            if (convertView != null && cache.IsCached(convertView))
            {
                cache.RecycleCell(convertView, mCell);
                return convertView;
            }

            // A new instance of the item's type is rendered instead of the item itself, so that
            // type needs a public parameterless constructor. BindingContext and Parent are copied
            // over from the item.
            mCell = (FastCell)Activator.CreateInstance(item.GetType());
            mCell.BindingContext = item.BindingContext;
            mCell.Parent = item.Parent;

            // PrepareCell runs at most once per cell, guarded by IsInitialized.
            if (!mCell.IsInitialized)
            {
                mCell.PrepareCell();
            }

            convertView = base.GetCellCore(mCell, convertView, parent, context);

            cache.CacheCell(mCell, convertView);

            return convertView;
        }
    }
}
