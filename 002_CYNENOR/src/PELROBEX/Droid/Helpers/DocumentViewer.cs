/*
 * Opens a local file in another app by sending a view intent with the given MIME type through a
 * chooser titled Select App.
 */
using Android.App;
using Android.Content;
using Android.OS;
using Android.Runtime;
using Android.Support.V4.Content;
using Android.Views;
using Android.Widget;
using PRINETOR.Xamarin.Controls;
using System;
using Xamarin.Forms;

namespace PELROBEX.Droid.Helpers
{
    public class DocumentViewer : IDocumentViewer
    {
        public void ShowDocumentFile(string filepath, string mimeType)
        {
            Android.Net.Uri uri = Android.Net.Uri.Parse("file://" + filepath);
            Intent intent = new Intent(Intent.ActionView);
            intent.SetDataAndType(uri, mimeType);
            intent.SetFlags(ActivityFlags.ClearWhenTaskReset | ActivityFlags.NewTask);
            Forms.Context.StartActivity(Intent.CreateChooser(intent, "Select App"));
        }
    }
}
