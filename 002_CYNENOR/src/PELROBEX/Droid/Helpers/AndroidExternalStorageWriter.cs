/*
 * Writes a byte array to a file in a TempImage folder at the root of external storage and returns
 * the file's full path. It first checks both the read and write external storage permissions. If
 * either is missing, it requests both from the current activity and returns an empty string
 * without writing, so the caller must call again after the user grants them. Each successful call
 * empties and recreates the folder before writing, so the folder holds only the newest file.
 */
using Android;
using Android.App;
using Android.Content;
using Android.Content.PM;
using Android.OS;
using Android.Support.V4.Content;
using PRINETOR.Xamarin.Controls;
using System;
using System.IO;
using Xamarin.Forms;

namespace PELROBEX.Droid.Helpers
{
    public class AndroidExternalStorageWriter : IAndroidExternalStorageWriter
    {
        [Obsolete("This method has been deprecated from SS.Xamarin.Controls.IAndroidExternalStorageWriter", false)]
        public string CreateFile(string filename, byte[] bytes)
        {
            Permission readPermission = ContextCompat.CheckSelfPermission(Forms.Context, Manifest.Permission.ReadExternalStorage);
            Permission writePermission = ContextCompat.CheckSelfPermission(Forms.Context, Manifest.Permission.WriteExternalStorage);

            if ((readPermission != Permission.Granted) || (writePermission != Permission.Granted))
            {
                // Forms.Context is cast to Activity because the permission request is made from an
                // activity; request code 1 comes back to that activity's permission result
                // callback.
                Android.Support.V4.App.ActivityCompat.RequestPermissions((Forms.Context as Android.App.Activity), new string[] { Manifest.Permission.ReadExternalStorage, Manifest.Permission.WriteExternalStorage }, 1);
                return string.Empty;
            }
            else
            {
                DirectoryInfo directoryInfo = new DirectoryInfo(Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage"));
                if (directoryInfo.Exists)
                {
                    // The files are deleted first because Directory.Delete without the recursive
                    // flag only removes an empty folder.
                    foreach (FileInfo file in directoryInfo.GetFiles())
                        file.Delete();
                    if (Directory.Exists(Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage")))
                        Directory.Delete(Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage"));
                }

                if (!Directory.Exists(Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage")))
                    Directory.CreateDirectory(Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage"));

                string fulpath = Path.Combine(Android.OS.Environment.ExternalStorageDirectory.AbsolutePath, "TempImage", filename);
                File.WriteAllBytes(fulpath, bytes);
                return fulpath;
            }
            
        }
    }
}
