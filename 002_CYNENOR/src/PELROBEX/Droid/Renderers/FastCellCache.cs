/*
 * Records, for each native list parent, which native views already host a FastCell, so a reused
 * view can be rebound to new data instead of rebuilt. RecycleCell needs the view to have been
 * stored by CacheCell first, which IsCached tells.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Android.Views;
using PRINETOR.Xamarin.Controls;
using AView = Android.Views.View;

namespace PELROBEX.Droid.Renderers
{
    /// <summary>
    /// The native views FastCellRenderer made, per list view: a recycled view keeps its FastCell and
    /// only takes the new cell's BindingContext.
    /// </summary>
    public class FastCellCache
    {
        public static FastCellCache Instance { get; } = new FastCellCache();

        /// <summary>
        /// The table holds each parent weakly, so a list view that is garbage collected takes its
        /// cache with it.
        /// </summary>
        readonly ConditionalWeakTable<ViewGroup, CellCache> caches = new ConditionalWeakTable<ViewGroup, CellCache>();

        public CellCache GetCellCache(ViewGroup parent) => caches.GetValue(parent, p => new CellCache());

        public class CellCache
        {
            readonly Dictionary<AView, FastCell> cells = new Dictionary<AView, FastCell>();

            public bool IsCached(AView view) => cells.ContainsKey(view);

            public void CacheCell(FastCell cell, AView view) => cells[view] = cell;

            public void RecycleCell(AView view, FastCell newCell)
            {
                // The dictionary indexer throws KeyNotFoundException for a view never passed to
                // CacheCell.
                var cell = cells[view];
                cell.OriginalBindingContext = newCell.BindingContext;
                cell.BindingContext = newCell.BindingContext;
            }
        }
    }
}
