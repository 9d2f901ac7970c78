/*
 * Describes one goods image as bindable state. It builds the image address by joining
 * PathParameter, FilePath and FileName with no separator added, then passes that string to
 * ImageHelper.GetBitmapImage to get an ImageSource. Initialize copies a GoodsImage model and sets
 * PathParameter last, so the FullPath and ImageUrl notifications fire after all path parts are in
 * place.
 */
using CYNENOR.LiveBid.Contract.Models;
using Microsoft.Practices.Unity;
using Xamarin.Forms;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class GoodsImageVM : ViewModelBase
    {
        public GoodsImageVM(IUnityContainer container)
        {
            this.container = container;
        }

        private IUnityContainer container;

        private string pathParameter;
        /// <summary>
        /// Also raises notifications for FullPath and ImageUrl, because both are computed from it.
        /// </summary>
        public string PathParameter
        {
            get { return pathParameter; }
            set
            {
                pathParameter = value;
                OnPropertyChanged("PathParameter");
                OnPropertyChanged("FullPath");
                OnPropertyChanged("ImageUrl");
            }
        }

        public string FullPath
        {
            get
            {
                // Plain concatenation: with parts "base/", "dir/" and "x.jpg" the result is
                // "base/dir/x.jpg". A null part contributes an empty string, and missing slashes
                // are not inserted.
                return string.Format("{0}{1}{2}", PathParameter, FilePath, FileName);
            }
        }

        private string typeFlag;
        public string TypeFlag
        {
            get { return typeFlag; }
            set
            {
                typeFlag = value;
                OnPropertyChanged("TypeFlag");
            }
        }

        private int imageSeq;
        public int ImageSeq
        {
            get { return imageSeq; }
            set
            {
                imageSeq = value;
                OnPropertyChanged("ImageSeq");
            }
        }

        private string companyCode;
        public string CompanyCode
        {
            get { return companyCode; }
            set
            {
                companyCode = value;
                OnPropertyChanged("CompanyCode");
            }
        }

        private string itemCode;
        public string ItemCode
        {
            get { return itemCode; }
            set
            {
                itemCode = value;
                OnPropertyChanged("ItemCode");
            }
        }

        private string fileName;
        public string FileName
        {
            get { return fileName; }
            // Notifies only for FileName; bindings on FullPath and ImageUrl refresh only when
            // PathParameter changes.
            set
            {
                fileName = value;
                OnPropertyChanged("FileName");
            }
        }

        private string filePath;
        public string FilePath
        {
            get { return filePath; }
            // Like FileName, this does not notify for FullPath or ImageUrl.
            set
            {
                filePath = value;
                OnPropertyChanged("FilePath");
            }
        }

        /// <summary>
        /// Recomputed on every read, so each binding read calls ImageHelper.GetBitmapImage again.
        /// </summary>
        public ImageSource ImageUrl
        {
            get
            {
                return Utils.ImageHelper.GetBitmapImage(FullPath);
            }
        }

        public void Initialize(GoodsImage item)
        {
            CompanyCode = item.CompanyCode;
            FileName = item.FileName;
            FilePath = item.FilePath;
            ImageSeq = item.ImageSeq;
            ItemCode = item.ItemCode;
            TypeFlag = item.TypeFlag;
            PathParameter = item.PathParameter;
        }
    }
}
