/*
 * Holds one auction item (a vehicle and its inspection checklist) as properties a view can bind
 * to. Most setters store the new value in a private field and then raise OnPropertyChanged (from
 * ViewModelBase) with the property's own name. SetGoods copies a subset of fields from a Goods
 * model, and DummyGood fills the whole checklist with "-", false and zero placeholders. The Images
 * setter rebuilds ImageUrls from each image's FullPath. The Display* properties have no fields of
 * their own: each read builds a caption from the current values and from text looked up through
 * TranslationUtils.
 */
using System;
using System.Collections.Generic;
using Microsoft.Practices.Unity;
using System.Collections.ObjectModel;
using CYNENOR.LiveBid.Models;
using CYNENOR.LiveBid.Mobile.Constants;

namespace CYNENOR.LiveBid.Bidder.ViewModels
{
    public class GoodsVM : ViewModelBase
    {
        /// <summary>
        /// Unity container passed to the constructor and kept for the life of the view model;
        /// nothing else is initialised alongside it.
        /// </summary>
        IUnityContainer container;

        /// <summary>
        /// Backing fields for the bound properties below. Until a setter, SetGoods or DummyGood
        /// writes them, strings are null, flags false, numbers zero and the date default(DateTime).
        /// </summary>
        private string itemCode;
        private string refDocumentNo;
        private string sellerCode;
        private string brandCode;
        private string brandNameEng;
        private string brandNameThai;
        private string modelCode;
        private string modelName;
        private string custSubModelCode;
        private string subModelCode;
        private string subModelName;
        /// <summary>
        /// Numeric province key. The readable province name is kept separately in provinceName,
        /// which SetGoods does not fill, so the two can disagree.
        /// </summary>
        private long provinceId;
        private string colorCode;
        private string colorName;
        private string engineCode;
        private string vinNo;
        private string gearType;
        /// <summary>
        /// Copied by SetGoods and reset to "-" by DummyGood. No display property reads it.
        /// </summary>
        private string companyCode;
        private string gearCode;
        private string fuelKindId;
        private string productCategoryCode;
        private string productCategoryName;
        private string productSubCategoryCode;
        private string productSubCategoryName;
        private string remark;
        /// <summary>
        /// Kept as a string, not a number, so DisplayDetail1 and DisplayAllDetail print whatever
        /// text was supplied, including "-" after DummyGood.
        /// </summary>
        private string licenseYears;
        private string contractNo;
        private string refFileName;
        private string rfidActive;
        private string rfidPassive;
        /// <summary>
        /// The boolean *Flag fields hold yes/no checklist answers. They stay false until set:
        /// SetGoods copies none of them, and DummyGood sets them back to false.
        /// </summary>
        private bool keyFlag;
        private bool redLicensePlateFlag;
        private string licensePlateNo;
        /// <summary>
        /// Several items come in pairs: a string *Flag field (license plate, color code, engine
        /// number, VIN, fuel kind) next to a bool *NotMatchFlag field. Nothing in this class keeps
        /// the two members of a pair consistent.
        /// </summary>
        private string licensePlateNoFlag;
        private bool licensePlateNotMatchFlag;
        private string colorCodeFlag;
        private bool colorCodeNotMatchFlag;
        private bool engineNotMatchFlag;
        private string engineNoFlag;
        private bool vinNotMatchFlag;
        private string vinNoFlag;
        /// <summary>
        /// fuelType, fuelKindId, fuelKindFlag and fuelKindName are four separate strings. No code
        /// here derives one from another.
        /// </summary>
        private string fuelType;
        private bool gasTankFlag;
        private string fuelKindFlag;
        private bool fuelKindNotMatchFlag;
        /// <summary>
        /// Fuel level is free text, with otherFuelLevel as a second text value. DummyGood sets both
        /// to "-".
        /// </summary>
        private string fuelLevel;
        private string otherFuelLevel;
        /// <summary>
        /// Received mileage is a double, but stock mileage below is a string. Only StockMiles
        /// appears in a caption (DisplayDetail3).
        /// </summary>
        private double receiveMiles;
        private string stockMiles;
        private string assetDesc;
        private string damageDesc;
        /// <summary>
        /// ccId and deliverId are numeric keys paired with the text fields ccName and deliverDesc
        /// further down. SetGoods fills only ccId and ccName of these.
        /// </summary>
        private long ccId;
        private long deliverId;
        private string ocpbType;
        /// <summary>
        /// Held as a double. DummyGood resets it to 0.
        /// </summary>
        private double ocpbOwnerSeq;
        /// <summary>
        /// Status values kept as strings. DummyGood sets each to "-", and no code here interprets
        /// them.
        /// </summary>
        private string chkStatusFlag;
        private string resultChkStatusFlag;
        private string resultDesc;
        private bool frontBumperFlag;
        private bool fogLightFlag;
        private bool headLightFlag;
        private bool turnSignalFlag;
        private bool frontLicensePlateFlag;
        private bool frontWindscreenFlag;
        private string frontWindscreenBrand;
        private bool wiperFlag;
        private bool outsideMirrorFlag;
        private bool rearWidescreenFlag;
        private bool rearBumperFlag;
        private bool rearLicensePlateFlag;
        private bool tailLightFlag;
        

        /// <summary>
        /// Quantity fields are doubles placed after their matching presence flags. Nothing checks
        /// that a quantity is zero when its flag is false, or the other way round.
        /// </summary>
        private bool alloyWheelFlag;
        private double alloyWheelQty;
        private bool wheelFlag;
        private double wheelQty;
        private bool wheelCapsFlag;
        private double wheelCapsQty;
        private bool tireFlag;
        private string tireBrand;
        private bool linerFlag;
        private bool steeringWheelFlag;
        private bool sunVisorFlag;
        private bool rearViewMirrorFlag;
        private bool carCigaretteLighterFlag;
        private bool gearboxFlag;
        private bool gearlockFlag;
        private bool airConditionFlag;
        private bool navigatorFlag;
        private bool carManualFlag;
        private bool remoteFlag;
        private bool frontSeatFlag;
        private bool backSeatFlag;
        private bool rubberFloorMatsFlag;
        private bool carpetFloorMatsFlag;
        private bool carCurtainFlag;
        private bool taxdiscFlag;
        /// <summary>
        /// Stays at default(DateTime) until a caller or DummyGood sets it. DummyGood writes the
        /// current local time.
        /// </summary>
        private DateTime taxdiscExpireDate;
        private bool batteryFlag;
        private string batteryBrand;
        private bool airCompressorFlag;
        private bool ecuFlag;
        private bool wheelServiceToolSetFlag;
        private bool jackFlag;
        private bool spareTireFlag;
        private string spareTireBrand;
        private bool spareWheelFlag;
        private bool otherToolsFlag;
        private string otherToolsDesc;
        private bool carAudioFlag;
        private string audioBrand;
        private bool tapFlag;
        private bool tvFlag;
        private bool dvdFlag;
        private bool vcdFlag;
        private bool cdFlag;
        private bool mp3Flag;
        private bool audioRemote;
        private bool frontSpeakerFlag;
        private string frontSpeakerBrand;
        private bool rearSpeakerFlag;
        private string rearSpeakerBrand;
        private bool powerAmpFlag;
        private string powerAmpBrand;
        private bool preAmpFlag;
        private string preAmpBrand;
        /// <summary>
        /// Single thumbnail reference, separate from the images collection. SetGoods copies it from
        /// the Goods model.
        /// </summary>
        private string thumbnailImage;
        /// <summary>
        /// Readable names that go with codes stored earlier. SetGoods fills only ccName and
        /// gearName among these, so names such as provinceName keep their previous value unless set
        /// directly.
        /// </summary>
        private string ccName;
        private string gearName;
        private string gearTypeName;
        private string deliverDesc;
        private string fuelKindName;
        private string ocpbDesc;
        private string provinceName;
        private string custSubModelName;
      
        /// <summary>
        /// Image view models. Assigning the Images property also rebuilds imageUrls from this
        /// collection.
        /// </summary>
        private ObservableCollection<GoodsImageVM> images;
        /// <summary>
        /// Grade entries copied from the Goods model by SetGoods. The Grades property raises no
        /// change notification.
        /// </summary>
        private List<CYNENOR.LiveBid.Core.Model.GradeData> grades;

        /// <summary>
        /// Derived list of image paths. It is written only by the Images setter or by a direct
        /// ImageUrls assignment.
        /// </summary>
        private ObservableCollection<string> imageUrls;

        /// <summary>
        /// Only stores the container. Every other field keeps its default, so before any setter
        /// runs DisplayName reads "    " (four spaces between null parts), and Images, ImageUrls
        /// and Grades return null.
        /// </summary>
        public GoodsVM(IUnityContainer container)
        {
            this.container = container;
        }


        /// <summary>
        /// Like most properties below, the setter writes the field and then raises
        /// OnPropertyChanged with a literal name. That literal must match the property name
        /// exactly, or bound views will not refresh; renaming a property means editing its string
        /// too.
        /// </summary>
        public string ItemCode { 
            get
            {
                return itemCode;
            }
            set
            {
                // The field is written before the notification, so a handler that reads ItemCode
                // during the event already sees the new value. The same order holds in every
                // notifying setter here.
                itemCode = value;
                this.OnPropertyChanged("ItemCode");
            }
        }

        public string RefDocumentNo {
            get
            {
                return refDocumentNo;
            }
            set
            {
                refDocumentNo = value;
                this.OnPropertyChanged("RefDocumentNo");
            }
        }

        public string SellerCode {
            get
            {
                return sellerCode;
            }
            set
            {
                sellerCode = value;
                this.OnPropertyChanged("SellerCode");
            }
        }

        /// <summary>
        /// Copied from Goods by SetGoods; DummyGood sets it to "-".
        /// </summary>
        public string BrandCode {
            get
            {
                return brandCode;
            }
            set
            {
                brandCode = value;
                this.OnPropertyChanged("BrandCode");
            }
        }

        /// <summary>
        /// First part of DisplayName, and the value after the "BrandName" label in
        /// DisplayAllDetail, which skips it when null or empty.
        /// </summary>
        public string BrandNameEng
        {
            get
            {
                return brandNameEng;
            }
            set
            {
                brandNameEng = value;
                this.OnPropertyChanged("BrandNameEng");
            }
        }

        /// <summary>
        /// Filled by SetGoods, but none of the display properties here reads it. Captions use
        /// BrandNameEng.
        /// </summary>
        public string BrandNameThai
        {
            get
            {
                return brandNameThai;
            }
            set
            {
                brandNameThai = value;
                this.OnPropertyChanged("BrandNameThai");
            }
        }

        /// <summary>
        /// Copied by SetGoods together with ModelName.
        /// </summary>
        public string ModelCode {
            get
            {
                return modelCode;
            }
            set
            {
                modelCode = value;
                this.OnPropertyChanged("ModelCode");
            }
        }
            
        /// <summary>
        /// Second part of DisplayName. DisplayAllDetail shows it after the "ModelName" label only
        /// when it is not null or empty.
        /// </summary>
        public string ModelName {
            get
            {
                return modelName;
            }
            set
            {
                modelName = value;
                this.OnPropertyChanged("ModelName");
            }
        }
   
        /// <summary>
        /// SetGoods does not copy this value, so it keeps whatever an earlier assignment or
        /// DummyGood left.
        /// </summary>
        public string CustSubModelCode {
            get
            {
                return custSubModelCode;
            }
            set
            {
                custSubModelCode = value;
                this.OnPropertyChanged("CustSubModelCode");
            }
        }

        public string SubModelCode { 
            get
            {
                return subModelCode;
            }
            set
            {
                subModelCode = value;
                this.OnPropertyChanged("SubModelCode");
            }
        }

        /// <summary>
        /// Third part of DisplayName. No other caption reads it.
        /// </summary>
        public string SubModelName {
            get
            {
                return subModelName;
            }
            set
            {
                subModelName = value;
                this.OnPropertyChanged("SubModelName");
            }
        }
               
        /// <summary>
        /// A long that defaults to 0. SetGoods copies it, and DummyGood sets it back to 0.
        /// </summary>
        public long ProvinceId {
            get
            {
                return provinceId;
            }
            set
            {
                provinceId = value;
                this.OnPropertyChanged("ProvinceId");
            }
        }

        public string ColorCode {
            get
            {
                return colorCode;
            }
            set
            {
                colorCode = value;
                this.OnPropertyChanged("ColorCode");
            }
        }

        /// <summary>
        /// Read by DisplayDetail1 as the second format argument and by DisplayAllDetail after the
        /// "Color" label.
        /// </summary>
        public string ColorName {
            get
            {
                return colorName;
            }
            set
            {
                colorName = value;
                this.OnPropertyChanged("ColorName");
            }
        }

        /// <summary>
        /// SetGoods does not copy EngineCode; only direct assignment or DummyGood changes it.
        /// </summary>
        public string EngineCode {
            get
            {
                return engineCode;
            }
            set
            {
                engineCode = value;
                this.OnPropertyChanged("EngineCode");
            }
        }
            
        /// <summary>
        /// SetGoods does not copy VinNo; only direct assignment or DummyGood changes it.
        /// </summary>
        public string VinNo {
            get
            {
                return vinNo;
            }
            set
            {
                vinNo = value;
                this.OnPropertyChanged("VinNo");
            }
        }
   
        /// <summary>
        /// GearType, GearCode and GearName are copied by SetGoods. GearTypeName is not, so it can
        /// lag behind GearType.
        /// </summary>
        public string GearType { 
            get
            {
                return gearType;
            }
            set
            {
                gearType = value;
                this.OnPropertyChanged("GearType");
            }
        }

        public string CompanyCode { 
            get
            {
                return companyCode;
            }
            set
            {
                companyCode = value;
                this.OnPropertyChanged("CompanyCode");
            }
        }

        public string GearCode { 
            get
            {
                return gearCode;
            }
            set
            {
                gearCode = value;
                this.OnPropertyChanged("GearCode");
            }
        }

        public string FuelKindId { 
            get
            {
                return fuelKindId;
            }
            set
            {
                fuelKindId = value;
                this.OnPropertyChanged("FuelKindId");
            }
        }

        public string ProductCategoryCode { 
            get
            {
                return productCategoryCode;
            }
            set
            {
                productCategoryCode = value;
                this.OnPropertyChanged("ProductCategoryCode");
            }
        }

        public string ProductCategoryName {
            get
            {
                return productCategoryName;
            }
            set
            {
                productCategoryName = value;
                this.OnPropertyChanged("ProductCategoryName");
            }
        }

        public string ProductSubCategoryCode {
            get
            {
                return productSubCategoryCode;
            }
            set
            {
                productSubCategoryCode = value;
                this.OnPropertyChanged("ProductSubCategoryCode");
            }
        }

        public string ProductSubCategoryName {
            get
            {
                return productSubCategoryName;
            }
            set
            {
                productSubCategoryName = value;
                this.OnPropertyChanged("ProductSubCategoryName");
            }
        }
   
        /// <summary>
        /// Free-text remark. SetGoods does not copy it, and DummyGood sets it to "-".
        /// </summary>
        public string Remark { 
            get
            {
                return remark;
            }
            set
            {
                remark = value;
                this.OnPropertyChanged("Remark");
            }
        }

        /// <summary>
        /// First format argument of DisplayDetail1, and shown after the "Year" label in
        /// DisplayAllDetail when not empty.
        /// </summary>
        public string LicenseYears { 
            get
            {
                return licenseYears;
            }
            set
            {
                licenseYears = value;
                this.OnPropertyChanged("LicenseYears");
            }
        }

        public string ContractNo {
            get
            {
                return contractNo;
            }
            set
            {
                contractNo = value;
                this.OnPropertyChanged("ContractNo");
            }
        }
    
        public string RefFileName {
            get
            {
                return refFileName;
            }
            set
            {
                refFileName = value;
                this.OnPropertyChanged("RefFileName");
            }
        }
   
        /// <summary>
        /// RFID identifiers are plain strings and are not copied by SetGoods. DummyGood sets both
        /// to "-".
        /// </summary>
        public string RFIDActive { 
            get
            {
                return rfidActive;
            }
            set
            {
                rfidActive = value;
                this.OnPropertyChanged("RFIDActive");
            }
        }
    
        public string RFIDPassive { 
            get
            {
                return rfidPassive;
            }
            set
            {
                rfidPassive = value;
                this.OnPropertyChanged("RFIDPassive");
            }
        }
    
        public bool KeyFlag { 
            get
            {
                return keyFlag;
            }
            set
            {
                keyFlag = value;
                this.OnPropertyChanged("KeyFlag");
            }
        }
    
        public bool RedLicensePlateFlag { 
            get
            {
                return redLicensePlateFlag;
            }
            set
            {
                redLicensePlateFlag = value;
                this.OnPropertyChanged("RedLicensePlateFlag");
            }
        }
    
        /// <summary>
        /// Read by three captions: the fourth part of DisplayName, the first argument of
        /// DisplayDetail2, and the "Plate" entry of DisplayLicense.
        /// </summary>
        public string LicensePlateNo { 
            get
            {
                return licensePlateNo;
            }
            set
            {
                licensePlateNo = value;
                this.OnPropertyChanged("LicensePlateNo");
            }
        }

        /// <summary>
        /// Text counterpart of LicensePlateNotMatchFlag. Setting one does not change the other.
        /// </summary>
        public string LicensePlateNoFlag {
            get
            {
                return licensePlateNoFlag;
            }
            set
            {
                licensePlateNoFlag = value;
                this.OnPropertyChanged("LicensePlateNoFlag");
            }
        }

        /// <summary>
        /// Boolean mismatch marker for the license plate, independent of the text flag above.
        /// </summary>
        public bool LicensePlateNotMatchFlag {
            get
            {
                return licensePlateNotMatchFlag;
            }
            set
            {
                licensePlateNotMatchFlag = value;
                this.OnPropertyChanged("LicensePlateNotMatchFlag");
            }
        }

        public string ColorCodeFlag {
            get
            {
                return colorCodeFlag;
            }
            set
            {
                colorCodeFlag = value;
                this.OnPropertyChanged("ColorCodeFlag");
            }
        }

        public bool ColorCodeNotMatchFlag {
            get
            {
                return colorCodeNotMatchFlag;
            }
            set
            {
                colorCodeNotMatchFlag = value;
                this.OnPropertyChanged("ColorCodeNotMatchFlag");
            }
        }

        public bool EngineNotMatchFlag {
            get
            {
                return engineNotMatchFlag;
            }
            set
            {
                engineNotMatchFlag = value;
                this.OnPropertyChanged("EngineNotMatchFlag");
            }
        }

        public string EngineNoFlag {
            get
            {
                return engineNoFlag;
            }
            set
            {
                engineNoFlag = value;
                this.OnPropertyChanged("EngineNoFlag");
            }
        }

        public bool VinNotMatchFlag {
            get
            {
                return vinNotMatchFlag;
            }
            set
            {
                vinNotMatchFlag = value;
                this.OnPropertyChanged("VinNotMatchFlag");
            }
        }

        public string VinNoFlag {
            get
            {
                return vinNoFlag;
            }
            set
            {
                vinNoFlag = value;
                this.OnPropertyChanged("VinNoFlag");
            }
        }
    
        /// <summary>
        /// Fuel type text, separate from FuelKindId and FuelKindName. No conversion between them
        /// exists here.
        /// </summary>
        public string FuelType {
            get
            {
                return fuelType;
            }
            set
            {
                fuelType = value;
                this.OnPropertyChanged("FuelType");
            }
        }

        public bool GasTankFlag {
            get
            {
                return gasTankFlag;
            }
            set
            {
                gasTankFlag = value;
                this.OnPropertyChanged("GasTankFlag");
            }
        }

        public string FuelKindFlag {
            get
            {
                return fuelKindFlag;
            }
            set
            {
                fuelKindFlag = value;
                this.OnPropertyChanged("FuelKindFlag");
            }
        }

        public bool FuelKindNotMatchFlag {
            get
            {
                return fuelKindNotMatchFlag;
            }
            set
            {
                fuelKindNotMatchFlag = value;
                this.OnPropertyChanged("FuelKindNotMatchFlag");
            }
        }
    
        public string FuelLevel {
            get
            {
                return fuelLevel;
            }
            set
            {
                fuelLevel = value;
                this.OnPropertyChanged("FuelLevel");
            }
        }
    
        public string OtherFuelLevel {
            get
            {
                return otherFuelLevel;
            }
            set
            {
                otherFuelLevel = value;
                this.OnPropertyChanged("OtherFuelLevel");
            }
        }
    
        /// <summary>
        /// Numeric mileage. None of the captions uses it; DisplayDetail3 reads StockMiles instead.
        /// </summary>
        public double ReceiveMiles {
            get
            {
                return receiveMiles;
            }
            set
            {
                receiveMiles = value;
                this.OnPropertyChanged("ReceiveMiles");
            }
        }
    
        /// <summary>
        /// Text mileage shown by DisplayDetail3 as its only format argument. SetGoods copies it
        /// from Goods.
        /// </summary>
        public string StockMiles {
            get
            {
                return stockMiles;
            }
            set
            {
                stockMiles = value;
                this.OnPropertyChanged("StockMiles");
            }
        }

        public string AssetDesc {
            get
            {
                return assetDesc;
            }
            set
            {
                assetDesc = value;
                this.OnPropertyChanged("AssetDesc");
            }
        }

        public string DamageDesc {
            get
            {
                return damageDesc;
            }
            set
            {
                damageDesc = value;
                this.OnPropertyChanged("DamageDesc");
            }
        }

        /// <summary>
        /// The notification literal "CcID" uses the property's casing, not the field's, and that is
        /// the name bindings must use.
        /// </summary>
        public long CcID {
            get
            {
                return ccId;
            }
            set
            {
                ccId = value;
                this.OnPropertyChanged("CcID");
            }
        }

        public long DeliverID {
            get
            {
                return deliverId;
            }
            set
            {
                deliverId = value;
                this.OnPropertyChanged("DeliverID");
            }
        }

        public string OcpbType {
            get
            {
                return ocpbType;
            }
            set
            {
                ocpbType = value;
                this.OnPropertyChanged("OcpbType");
            }
        }

        /// <summary>
        /// Double value reset to 0 by DummyGood; nothing here reads it.
        /// </summary>
        public double OcpbOwnerSeq {
            get
            {
                return ocpbOwnerSeq;
            }
            set
            {
                ocpbOwnerSeq = value;
                this.OnPropertyChanged("OcpbOwnerSeq");
            }
        }

        public string ChkStatusFlag {
            get
            {
                return chkStatusFlag;
            }
            set
            {
                chkStatusFlag = value;
                this.OnPropertyChanged("ChkStatusFlag");
            }
        }

        /// <summary>
        /// The notification is raised like the others, even though this accessor block ends with an
        /// extra blank line.
        /// </summary>
        public string ResultChkStatusFlag {
            get
            {
                return resultChkStatusFlag;
            }
            set
            {
                resultChkStatusFlag = value;
                this.OnPropertyChanged("ResultChkStatusFlag");
            }

        }

        public string ResultDesc {
            get
            {
                return resultDesc;
            }
            set
            {
                resultDesc = value;
                this.OnPropertyChanged("ResultDesc");
            }
        }

        public bool FrontBumperFlag {
            get
            {
                return frontBumperFlag;
            }
            set
            {
                frontBumperFlag = value;
                this.OnPropertyChanged("FrontBumperFlag");
            }
        }

        public bool FogLightFlag {
            get
            {
                return fogLightFlag;
            }
            set
            {
                fogLightFlag = value;
                this.OnPropertyChanged("FogLightFlag");
            }
        }

        /// <summary>
        /// The property is spelled HeadlightFlag while its field is headLightFlag. The notification
        /// uses the property spelling, which is the name bindings see.
        /// </summary>
        public bool HeadlightFlag {
            get
            {
                return headLightFlag;
            }
            set
            {
                headLightFlag = value;
                this.OnPropertyChanged("HeadlightFlag");
            }
        }

        public bool TurnSignalFlag {
            get
            {
                return turnSignalFlag;
            }
            set
            {
                turnSignalFlag = value;
                this.OnPropertyChanged("TurnSignalFlag");
            }
        }

        public bool FrontLicensePlateFlag {
            get
            {
                return frontLicensePlateFlag;
            }
            set
            {
                frontLicensePlateFlag = value;
                this.OnPropertyChanged("FrontLicensePlateFlag");
            }
        }

        public bool FrontWindscreenFlag {
            get
            {
                return frontWindscreenFlag;
            }
            set
            {
                frontWindscreenFlag = value;
                this.OnPropertyChanged("FrontWindscreenFlag");
            }
        }

        public string FrontWindscreenBrand {
            get
            {
                return frontWindscreenBrand;
            }
            set
            {
                frontWindscreenBrand = value;
                this.OnPropertyChanged("FrontWindscreenBrand");
            }
        }

        public bool WiperFlag {
            get
            {
                return wiperFlag;
            }
            set
            {
                wiperFlag = value;
                this.OnPropertyChanged("WiperFlag");
            }
        }

        public bool OutsideMirrorFlag {
            get
            {
                return outsideMirrorFlag;
            }
            set
            {
                outsideMirrorFlag = value;
                this.OnPropertyChanged("OutsideMirrorFlag");
            }
        }

        /// <summary>
        /// Used under its own name, RearWidescreenFlag; the notification literal repeats the same
        /// spelling.
        /// </summary>
        public bool RearWidescreenFlag {
            get
            {
                return rearWidescreenFlag;
            }
            set
            {
                rearWidescreenFlag = value;
                this.OnPropertyChanged("RearWidescreenFlag");
            }
        }

        public bool RearBumperFlag {
            get
            {
                return rearBumperFlag;
            }
            set
            {
                rearBumperFlag = value;
                this.OnPropertyChanged("RearBumperFlag");
            }
        }

        public bool RearLicensePlateFlag {
            get
            {
                return rearLicensePlateFlag;
            }
            set
            {
                rearLicensePlateFlag = value;
                this.OnPropertyChanged("RearLicensePlateFlag");
            }
        }

        public bool TailLightFlag {
            get
            {
                return tailLightFlag;
            }
            set
            {
                tailLightFlag = value;
                this.OnPropertyChanged("TailLightFlag");
            }
        }
            

        public bool AlloyWheelFlag {
            get
            {
                return alloyWheelFlag;
            }
            set
            {
                alloyWheelFlag = value;
                this.OnPropertyChanged("AlloyWheelFlag");
            }
        }

        /// <summary>
        /// Count stored as a double, so fractional values are accepted. DummyGood resets it to 0.
        /// </summary>
        public double AlloyWheelQty {
            get
            {
                return alloyWheelQty;
            }
            set
            {
                alloyWheelQty = value;
                this.OnPropertyChanged("AlloyWheelQty");
            }
        }

        public bool WheelFlag {
            get
            {
                return wheelFlag;
            }
            set
            {
                wheelFlag = value;
                this.OnPropertyChanged("WheelFlag");
            }
        }

        /// <summary>
        /// Wheel count beside WheelFlag; the two are set separately.
        /// </summary>
        public double WheelQty {
            get
            {
                return wheelQty;
            }
            set
            {
                wheelQty = value;
                this.OnPropertyChanged("WheelQty");
            }
        }

        public bool WheelCapsFlag {
            get
            {
                return wheelCapsFlag;
            }
            set
            {
                wheelCapsFlag = value;
                this.OnPropertyChanged("WheelCapsFlag");
            }
        }

        /// <summary>
        /// Wheel-cap count beside WheelCapsFlag; DummyGood resets both.
        /// </summary>
        public double WheelCapsQty {
            get
            {
                return wheelCapsQty;
            }
            set
            {
                wheelCapsQty = value;
                this.OnPropertyChanged("WheelCapsQty");
            }
        }

        public bool TireFlag {
            get
            {
                return tireFlag;
            }
            set
            {
                tireFlag = value;
                this.OnPropertyChanged("TireFlag");
            }
        }

        /// <summary>
        /// Brand text that goes with TireFlag; it can be set whatever TireFlag holds.
        /// </summary>
        public string TireBrand {
            get
            {
                return tireBrand;
            }
            set
            {
                tireBrand = value;
                this.OnPropertyChanged("TireBrand");
            }
        }

        public bool LinerFlag {
            get
            {
                return linerFlag;
            }
            set
            {
                linerFlag = value;
                this.OnPropertyChanged("LinerFlag");
            }
        }

        public bool SteeringWheelFlag {
            get
            {
                return steeringWheelFlag;
            }
            set
            {
                steeringWheelFlag = value;
                this.OnPropertyChanged("SteeringWheelFlag");
            }
        }

        public bool SunVisorFlag {
            get
            {
                return sunVisorFlag;
            }
            set
            {
                sunVisorFlag = value;
                this.OnPropertyChanged("SunVisorFlag");
            }
        }

        public bool RearViewMirrorFlag {
            get
            {
                return rearViewMirrorFlag;
            }
            set
            {
                rearViewMirrorFlag = value;
                this.OnPropertyChanged("RearViewMirrorFlag");
            }
        }

        public bool CarCigaretteLighterFlag {
            get
            {
                return carCigaretteLighterFlag;
            }
            set
            {
                carCigaretteLighterFlag = value;
                this.OnPropertyChanged("CarCigaretteLighterFlag");
            }
        }

        public bool GearboxFlag {
            get
            {
                return gearboxFlag;
            }
            set
            {
                gearboxFlag = value;
                this.OnPropertyChanged("GearboxFlag");
            }
        }

        public bool GearlockFlag {
            get
            {
                return gearlockFlag;
            }
            set
            {
                gearlockFlag = value;
                this.OnPropertyChanged("GearlockFlag");
            }
        }

        public bool AirConditionFlag {
            get
            {
                return airConditionFlag;
            }
            set
            {
                airConditionFlag = value;
                this.OnPropertyChanged("AirConditionFlag");
            }
        }

        public bool NavigatorFlag {
            get
            {
                return navigatorFlag;
            }
            set
            {
                navigatorFlag = value;
                this.OnPropertyChanged("NavigatorFlag");
            }
        }

        public bool CarManualFlag {
            get
            {
                return carManualFlag;
            }
            set
            {
                carManualFlag = value;
                this.OnPropertyChanged("CarManualFlag");
            }
        }

        public bool RemoteFlag {
            get
            {
                return remoteFlag;
            }
            set
            {
                remoteFlag = value;
                this.OnPropertyChanged("RemoteFlag");
            }
        }

        public bool FrontSeatFlag {
            get
            {
                return frontSeatFlag;
            }
            set
            {
                frontSeatFlag = value;
                this.OnPropertyChanged("FrontSeatFlag");
            }
        }

        public bool BackSeatFlag {
            get
            {
                return backSeatFlag;
            }
            set
            {
                backSeatFlag = value;
                this.OnPropertyChanged("BackSeatFlag");
            }
        }

        public bool RubberFloorMatsFlag {
            get
            {
                return rubberFloorMatsFlag;
            }
            set
            {
                rubberFloorMatsFlag = value;
                this.OnPropertyChanged("RubberFloorMatsFlag");
            }
        }

        public bool CarpetFloorMatsFlag {
            get
            {
                return carpetFloorMatsFlag;
            }
            set
            {
                carpetFloorMatsFlag = value;
                this.OnPropertyChanged("CarpetFloorMatsFlag");
            }
        }

        public bool CarCurtainFlag {
            get
            {
                return carCurtainFlag;
            }
            set
            {
                carCurtainFlag = value;
                this.OnPropertyChanged("CarCurtainFlag");
            }
        }

        /// <summary>
        /// Presence flag for the tax disc. The related expiry date is a separate DateTime property.
        /// </summary>
        public bool TaxdiscFlag {
            get
            {
                return taxdiscFlag;
            }
            set
            {
                taxdiscFlag = value;
                this.OnPropertyChanged("TaxdiscFlag");
            }
        }

        /// <summary>
        /// A DateTime, not nullable, so "no date" can only show up as default(DateTime) or whatever
        /// DummyGood wrote (the current local time).
        /// </summary>
        public DateTime TaxdiscExpireDate {
            get
            {
                return taxdiscExpireDate;
            }
            set
            {
                taxdiscExpireDate = value;
                this.OnPropertyChanged("TaxdiscExpireDate");
            }
        }

        public bool BatteryFlag {
            get
            {
                return batteryFlag;
            }
            set
            {
                batteryFlag = value;
                this.OnPropertyChanged("BatteryFlag");
            }
        }

        /// <summary>
        /// Brand text that goes with BatteryFlag; DummyGood sets it to "-".
        /// </summary>
        public string BatteryBrand {
            get
            {
                return batteryBrand;
            }
            set
            {
                batteryBrand = value;
                this.OnPropertyChanged("BatteryBrand");
            }
        }

        public bool AirCompressorFlag {
            get
            {
                return airCompressorFlag;
            }
            set
            {
                airCompressorFlag = value;
                this.OnPropertyChanged("AirCompressorFlag");
            }
        }

        public bool ECUFlag {
            get
            {
                return ecuFlag;
            }
            set
            {
                ecuFlag = value;
                this.OnPropertyChanged("ECUFlag");
            }
        }

        public bool WheelServiceToolSetFlag {
            get
            {
                return wheelServiceToolSetFlag;
            }
            set
            {
                wheelServiceToolSetFlag = value;
                this.OnPropertyChanged("WheelServiceToolSetFlag");
            }
        }

        public bool JackFlag {
            get
            {
                return jackFlag;
            }
            set
            {
                jackFlag = value;
                this.OnPropertyChanged("JackFlag");
            }
        }

        public bool SpareTireFlag {
            get
            {
                return spareTireFlag;
            }
            set
            {
                spareTireFlag = value;
                this.OnPropertyChanged("SpareTireFlag");
            }
        }

        /// <summary>
        /// Spare tire brand text; DummyGood sets it to "-" while clearing SpareTireFlag.
        /// </summary>
        public string SpareTireBrand {
            get
            {
                return spareTireBrand;
            }
            set
            {
                spareTireBrand = value;
                this.OnPropertyChanged("SpareTireBrand");
            }
        }

        public bool SpareWheelFlag {
            get
            {
                return spareWheelFlag;
            }
            set
            {
                spareWheelFlag = value;
                this.OnPropertyChanged("SpareWheelFlag");
            }
        }

        public bool OtherToolsFlag {
            get
            {
                return otherToolsFlag;
            }
            set
            {
                otherToolsFlag = value;
                this.OnPropertyChanged("OtherToolsFlag");
            }
        }

        /// <summary>
        /// Description text that goes with OtherToolsFlag.
        /// </summary>
        public string OtherToolsDesc {
            get
            {
                return otherToolsDesc;
            }
            set
            {
                otherToolsDesc = value;
                this.OnPropertyChanged("OtherToolsDesc");
            }
        }

        public bool CarAudioFlag {
            get
            {
                return carAudioFlag;
            }
            set
            {
                carAudioFlag = value;
                this.OnPropertyChanged("CarAudioFlag");
            }
        }

        /// <summary>
        /// Audio brand text that goes with CarAudioFlag.
        /// </summary>
        public string AudioBrand {
            get
            {
                return audioBrand;
            }
            set
            {
                audioBrand = value;
                this.OnPropertyChanged("AudioBrand");
            }
        }

        public bool TapFlag {
            get
            {
                return tapFlag;
            }
            set
            {
                tapFlag = value;
                this.OnPropertyChanged("TapFlag");
            }
        }

        public bool TVFlag {
            get
            {
                return tvFlag;
            }
            set
            {
                tvFlag = value;
                this.OnPropertyChanged("TVFlag");
            }
        }

        public bool DVDFlag {
            get
            {
                return dvdFlag;
            }
            set
            {
                dvdFlag = value;
                this.OnPropertyChanged("DVDFlag");
            }
        }

        public bool VCDFlag {
            get
            {
                return vcdFlag;
            }
            set
            {
                vcdFlag = value;
                this.OnPropertyChanged("VCDFlag");
            }
        }

        public bool CDFlag {
            get
            {
                return cdFlag;
            }
            set
            {
                cdFlag = value;
                this.OnPropertyChanged("CDFlag");
            }
        }

        public bool MP3Flag {
            get
            {
                return mp3Flag;
            }
            set
            {
                mp3Flag = value;
                this.OnPropertyChanged("MP3Flag");
            }
        }

        /// <summary>
        /// Boolean without the Flag suffix. It still notifies under its own name, "AudioRemote".
        /// </summary>
        public bool AudioRemote {
            get
            {
                return audioRemote;
            }
            set
            {
                audioRemote = value;
                this.OnPropertyChanged("AudioRemote");
            }
        }

        public bool FrontSpeakerFlag {
            get
            {
                return frontSpeakerFlag;
            }
            set
            {
                frontSpeakerFlag = value;
                this.OnPropertyChanged("FrontSpeakerFlag");
            }
        }

        /// <summary>
        /// Brand fields for speakers and amplifiers go with the bool flag just before each one.
        /// </summary>
        public string FrontSpeakerBrand {
            get
            {
                return frontSpeakerBrand;
            }
            set
            {
                frontSpeakerBrand = value;
                this.OnPropertyChanged("FrontSpeakerBrand");
            }
        }

        public bool RearSpeakerFlag {
            get
            {
                return rearSpeakerFlag;
            }
            set
            {
                rearSpeakerFlag = value;
                this.OnPropertyChanged("RearSpeakerFlag");
            }
        }

        public string RearSpeakerBrand {
            get
            {
                return rearSpeakerBrand;
            }
            set
            {
                rearSpeakerBrand = value;
                this.OnPropertyChanged("RearSpeakerBrand");
            }
        }

        public bool PowerAmpFlag {
            get
            {
                return powerAmpFlag;
            }
            set
            {
                powerAmpFlag = value;
                this.OnPropertyChanged("PowerAmpFlag");
            }
        }

        public string PowerAmpBrand {
            get
            {
                return powerAmpBrand;
            }
            set
            {
                powerAmpBrand = value;
                this.OnPropertyChanged("PowerAmpBrand");
            }
        }

        public bool PreAmpFlag {
            get
            {
                return preAmpFlag;
            }
            set
            {
                preAmpFlag = value;
                this.OnPropertyChanged("PreAmpFlag");
            }
        }

        public string PreAmpBrand {
            get
            {
                return preAmpBrand;
            }
            set
            {
                preAmpBrand = value;
                this.OnPropertyChanged("PreAmpBrand");
            }
        }

        /// <summary>
        /// Copied from Goods by SetGoods. DummyGood sets the placeholder "-", not an empty value.
        /// </summary>
        public string ThumbnailImage { 
            get
            {
                return thumbnailImage;
            }
            set
            {
                thumbnailImage = value;
                this.OnPropertyChanged("ThumbnailImage");
            }
        }
    
        /// <summary>
        /// Copied by SetGoods together with CcID.
        /// </summary>
        public string CcName {
            get
            {
                return ccName;
            }
            set
            {
                ccName = value;
                this.OnPropertyChanged("CcName");
            }
        }

        public string GearName { 
            get
            {
                return gearName;
            }
            set
            {
                gearName = value;
                this.OnPropertyChanged("GearName");
            }
        }

        public string GearTypeName { 
            get
            {
                return gearTypeName;
            }
            set
            {
                gearTypeName = value;
                this.OnPropertyChanged("GearTypeName");
            }
        }

        public string DeliverDesc {
            get
            {
                return deliverDesc;
            }
            set
            {
                deliverDesc = value;
                this.OnPropertyChanged("DeliverDesc");
            }
        }

        public string FuelKindName {
            get
            {
                return fuelKindName;
            }
            set
            {
                fuelKindName = value;
                this.OnPropertyChanged("FuelKindName");
            }
        }

        public string OcpbDesc {
            get
            {
                return ocpbDesc;
            }
            set
            {
                ocpbDesc = value;
                this.OnPropertyChanged("OcpbDesc");
            }
        }

        /// <summary>
        /// Read by DisplayName, DisplayDetail2 and DisplayLicense. SetGoods does not fill it, so
        /// after SetGoods those captions show the province name from whatever last set this
        /// property.
        /// </summary>
        public string ProvinceName {
            get
            {
                return provinceName;
            }
            set
            {
                provinceName = value;
                this.OnPropertyChanged("ProvinceName");
            }
        }

        /// <summary>
        /// Not copied by SetGoods. DummyGood sets it to "-".
        /// </summary>
        public string CustSubModelName { 
            get
            {
                return custSubModelName;
            }
            set
            {
                custSubModelName = value;
                this.OnPropertyChanged("CustSubModelName");
            }
        }

        /// <summary>
        /// The setter only stores the list and raises no notification, so a view bound to Grades
        /// sees a newly assigned list only when it reads the property again for some other reason.
        /// </summary>
        public List<CYNENOR.LiveBid.Core.Model.GradeData> Grades {
            get
            {
                return grades;
            }
            set
            {
                grades = value;
            }

        }
       
                
        /// <summary>
        /// Setting Images also replaces ImageUrls with a snapshot of each image's FullPath. Items
        /// added to or removed from the Images collection later are not mirrored into ImageUrls.
        /// </summary>
        public ObservableCollection<GoodsImageVM> Images {
            get
            {
                return this.images;
            }
            set
            {
                this.images = value;
                // Images is announced before ImageUrls is rebuilt, so a handler reacting to
                // "Images" still sees the previous ImageUrls.
                this.OnPropertyChanged("Images");
                // A fresh collection is created on every assignment, so any earlier ImageUrls
                // instance is left as it was. Because the ImageUrls setter raises nothing, the
                // explicit notification after the loop is what tells views about it.
                ImageUrls = new ObservableCollection<string>();
                // A null value throws NullReferenceException here, after the images field has been
                // set, "Images" raised, and ImageUrls replaced by an empty collection. An empty
                // collection gives an empty ImageUrls.
                foreach (var image in images)
                {
                    ImageUrls.Add(image.FullPath);
                }
                // Raised once, after every path has been added, so bound views read the complete
                // list in one refresh instead of one per item.
                this.OnPropertyChanged("ImageUrls");
            }
        }


        /// <summary>
        /// The setter stores without notifying. Assigning it directly does not refresh bindings;
        /// the Images setter raises "ImageUrls" itself.
        /// </summary>
        public ObservableCollection<string> ImageUrls
        {
            get { return this.imageUrls; }
            set
            {
                this.imageUrls = value;
            }
        }


        /// <summary>
        /// Read-only caption recomputed on every get. No setter raises "DisplayName", so views see
        /// a new value only when they read it again.
        /// </summary>
        public string DisplayName
        {
            get
            {
                // C# string concatenation treats null as empty, so missing parts leave doubled
                // spaces. Brand "A", model "B", null sub-model, plate "1" and province "P" give "A
                // B  1 P". After DummyGood it reads "- - - - -".
                return this.BrandNameEng + " " + this.ModelName + " " + this.SubModelName + " "
                    + this.LicensePlateNo + " " + this.ProvinceName;
            }
        }

        /// <summary>
        /// Formats the translated "LBDisplayDetail1" template with LicenseYears as {0} and
        /// ColorName as {1}.
        /// </summary>
        public string DisplayDetail1
        {
            get
            {
                string val = TranslationUtils.getTranslation("LBDisplayDetail1");
                // string.Format ignores extra arguments, but a template that refers to {2} or
                // higher throws FormatException. The leading space is added whatever the template
                // holds.
                return " " + string.Format(val, this.LicenseYears, this.ColorName);
            }
        }

        public string DisplayDetail2
        {
            get
            {
                // Template key "LBDisplayDetail2" receives LicensePlateNo as {0} and ProvinceName
                // as {1}, with the same leading space as DisplayDetail1.
                string val = TranslationUtils.getTranslation("LBDisplayDetail2");
                return " " + string.Format(val, this.LicensePlateNo, this.ProvinceName);
            }
        }

        public string DisplayDetail3
        {
            get
            {
                // Template key "LBDisplayDetail3" gets one argument, StockMiles, so the template
                // may use only {0}.
                string val = TranslationUtils.getTranslation("LBDisplayDetail3");
                return " " + string.Format(val, this.StockMiles);
            }
        }

        /// <summary>
        /// Builds "label value " pairs for brand, model, color and year, in that fixed order,
        /// skipping any value that is null or empty.
        /// </summary>
        public string DisplayAllDetail
        {
            get
            {
                // Starts empty, so if all four values are null or empty the result is string.Empty
                // rather than null.
                string display = string.Empty;
                // Only null and empty are skipped. The "-" placeholder from DummyGood counts as a
                // value, so after DummyGood all four labels appear, each followed by " - ".
                if (!string.IsNullOrEmpty(this.BrandNameEng))
                {
                    display += TranslationUtils.getTranslation("BrandName") + " " + this.BrandNameEng + " ";
                }
                if (!string.IsNullOrEmpty(this.ModelName))
                {
                    display += TranslationUtils.getTranslation("ModelName") + " " + this.ModelName + " ";
                }
                if (!string.IsNullOrEmpty(this.ColorName))
                {
                    display += TranslationUtils.getTranslation("Color") + " " + this.ColorName + " ";
                }
                if (!string.IsNullOrEmpty(this.LicenseYears))
                {
                    display += TranslationUtils.getTranslation("Year") + " " + this.LicenseYears + " ";
                }
                // Each included pair ends with a space, so a non-empty result always has a
                // trailing space. For example, model "M" alone gives the translated "ModelName"
                // label, then " M ".
                return display;
            }
        }

        /// <summary>
        /// Same pattern as DisplayAllDetail for the plate and the province: the translated "Plate"
        /// and "Province" labels are used, and null or empty values are left out.
        /// </summary>
        public string DisplayLicense
        {
            get
            {
                string display = string.Empty;
                if (!string.IsNullOrEmpty(this.LicensePlateNo))
                {
                    display += TranslationUtils.getTranslation("Plate") + " " + this.LicensePlateNo + " ";
                }
                if (!string.IsNullOrEmpty(this.ProvinceName))
                {
                    display += TranslationUtils.getTranslation("Province") + " " + this.ProvinceName + " ";
                }
                // With a plate "1" and no province name, the result is the "Plate" label followed
                // by " 1 "; with neither, it is string.Empty.
                return display;
            }
        }

        /// <summary>
        /// Copies identity, category and selected display fields from a Goods model through the
        /// public setters, so each copied value raises its own change notification. Fields it does
        /// not touch, such as the checklist flags, VinNo, EngineCode, ProvinceName and Images, keep
        /// their previous values.
        /// </summary>
        public void SetGoods(Goods item)
        {
            // A null item leaves the view model unchanged and raises no notifications.
            if (item != null)
            {
                this.BrandCode = item.BrandCode;
                this.BrandNameEng = item.BrandNameEng;
                this.BrandNameThai = item.BrandNameThai;
                
                this.ColorCode = item.ColorCode;
                this.ColorName = item.ColorName;
                this.CompanyCode = item.CompanyCode;

                this.GearCode = item.GearCode;
                this.GearType = item.GearType;
                this.ItemCode = item.ItemCode;
                this.LicenseYears = item.LicenseYears;
                this.ModelCode = item.ModelCode;
                this.ModelName = item.ModelName;
                this.ProductCategoryCode = item.ProductCategoryCode;
                this.ProductCategoryName = item.ProductCategoryName;
                this.ProductSubCategoryCode = item.ProductSubCategoryCode;
                this.ProductSubCategoryName = item.ProductSubCategoryName;
                // Only the numeric province key is copied. ProvinceName, which the captions read,
                // is not updated here.
                this.ProvinceId = item.ProvinceId;
                this.SellerCode = item.SellerCode;
                this.SubModelCode = item.SubModelCode;
                this.SubModelName = item.SubModelName;
                this.CcID = item.CcID;
                this.CcName = item.CcName;
                this.GearName = item.GearName;
                // LicensePlateNo feeds DisplayName, DisplayDetail2 and DisplayLicense, but those
                // captions raise no notification of their own when it changes.
                this.LicensePlateNo = item.LicensePlateNo;
                this.SellerCode = item.SellerCode;
                this.StockMiles = item.StockMiles;
                this.ThumbnailImage = item.ThumbnailImage;

                // Grades goes through a setter that raises nothing, unlike the assignments above
                // it.
                this.Grades = item.Grades;
            }

        }
        /// <summary>
        /// Fills the view model with placeholder values: "-" for text, false for flags, 0 for
        /// numbers and the current time for the tax disc date. It does not touch Images, ImageUrls
        /// or Grades, and each assignment raises its own notification.
        /// </summary>
        public void DummyGood()
        {
            // The first block resets identity and category fields. The second block, from
            // AirCompressorFlag on, covers the checklist in alphabetical order and repeats a few
            // of these assignments, each repeat raising another notification.
            this.BrandCode = "-";
            this.BrandNameEng = "-";
            this.BrandNameThai = "-";
            this.ColorCode = "-";
            this.ColorName = "-";
            this.CompanyCode = "-";
            this.CustSubModelCode = "-";            
            this.EngineCode = "-";
            this.FuelKindId = "-";
            this.GearCode = "-";
            this.GearType = "-";
            this.ItemCode = "-";
            this.LicenseYears = "-";
            this.ModelCode = "-";
            this.ModelName = "-";
            this.ProductCategoryCode = "-";
            this.ProductCategoryName = "-";
            this.ProductSubCategoryCode = "-";
            this.ProductSubCategoryName = "-";
            // Numeric fields get 0 rather than "-", so a view showing ProvinceId displays 0
            // instead of a placeholder.
            this.ProvinceId = 0;
            this.RefDocumentNo = "-";
            this.Remark = "-";
            this.SellerCode = "-";
            this.SubModelCode = "-";
            this.SubModelName = "-";
            this.VinNo = "-";

            // Boolean checklist answers are reset to false, which a view cannot tell apart from an
            // explicit "no".
            this.AirCompressorFlag = false;
            this.AirConditionFlag = false;
            this.AlloyWheelFlag = false;
            // Quantities are reset to 0 alongside their flags, so flag and count agree after this
            // call.
            this.AlloyWheelQty = 0;
            this.AssetDesc = "-";
            this.AudioBrand = "-";
            this.AudioRemote = false;
            this.BackSeatFlag = false;
            this.BatteryBrand = "-";
            this.BatteryFlag = false;
            this.CarAudioFlag = false;
            this.CarCigaretteLighterFlag = false;
            this.CarCurtainFlag = false;
            this.CarManualFlag = false;
            this.CarpetFloorMatsFlag = false;
            this.CcID = 0;
            this.CcName = "-";
            this.CDFlag = false;
            this.ChkStatusFlag = "-";
            this.ColorCodeFlag = "-";
            this.ColorCodeNotMatchFlag = false;
            this.ContractNo = "-";
            this.CustSubModelCode = "-";
            this.CustSubModelName = "-";
            this.DamageDesc = "-";
            this.DeliverDesc = "-";
            this.DeliverID = 0;
            this.DVDFlag = false;
            this.ECUFlag = false;
            this.EngineNoFlag = "-";
            this.EngineNotMatchFlag = false;
            this.FogLightFlag = false;
            this.FrontBumperFlag = false;
            this.FrontLicensePlateFlag = false;
            this.FrontSeatFlag = false;
            this.FrontSpeakerBrand = "-";
            this.FrontSpeakerFlag = false;
            this.FrontWindscreenBrand = "-";
            this.FrontWindscreenFlag = false;
            this.FuelKindFlag = "-";
            this.FuelKindId = "-";
            this.FuelKindName = "-";
            this.FuelKindNotMatchFlag = false;
            this.FuelLevel = "-";
            this.FuelType = "-";
            this.GasTankFlag = false;
            this.GearboxFlag = false;
            this.GearCode = "-";
            this.GearlockFlag = false;
            this.GearName = "-";
            this.GearType = "-";
            this.GearTypeName = "-";
            this.HeadlightFlag = false;
            this.JackFlag = false;
            this.KeyFlag = false;
            // The "-" plate and province values make DisplayLicense show both labels, each
            // followed by " - ".
            this.LicensePlateNo = "-";
            this.LicensePlateNoFlag = "-";
            this.LicensePlateNotMatchFlag = false;
            this.LinerFlag = false;
            this.MP3Flag = false;
            this.NavigatorFlag = false;
            this.OcpbDesc = "-";
            this.OcpbOwnerSeq = 0;
            this.OcpbType = "-";
            this.OtherFuelLevel = "-";
            this.OtherToolsDesc = "-";
            this.OtherToolsFlag = false;
            this.OutsideMirrorFlag = false;
            this.PowerAmpBrand = "-";
            this.PowerAmpFlag = false;
            this.PreAmpBrand = "-";
            this.PreAmpFlag = false;
            this.ProvinceId = 0;
            this.ProvinceName = "-";
            this.RearBumperFlag = false;
            this.RearLicensePlateFlag = false;
            this.RearSpeakerBrand = "-";
            this.RearSpeakerFlag = false;
            this.RearViewMirrorFlag = false;
            this.RearWidescreenFlag = false;
            // ReceiveMiles becomes 0 while StockMiles becomes "-", matching their numeric and text
            // types.
            this.ReceiveMiles = 0;
            this.RedLicensePlateFlag = false;
            this.RefFileName = "-";
            this.RemoteFlag = false;
            this.ResultChkStatusFlag = "-";
            this.ResultDesc = "-";
            this.RFIDActive = "-";
            this.RFIDPassive = "-";
            this.RubberFloorMatsFlag = false;
            this.SellerCode = "-";
            this.SpareTireBrand = "-";
            this.SpareTireFlag = false;
            this.SpareWheelFlag = false;
            this.SteeringWheelFlag = false;
            this.StockMiles = "-";
            this.SunVisorFlag = false;
            this.TailLightFlag = false;
            this.TapFlag = false;
            // DateTime.Now gives the local current time, so repeated calls produce different
            // expiry dates rather than one fixed placeholder.
            this.TaxdiscExpireDate = DateTime.Now;
            this.TaxdiscFlag = false;
            // ThumbnailImage receives the text "-", so code that treats it as an image reference
            // gets that text, not null or empty.
            this.ThumbnailImage = "-";
            this.TireBrand = "-";
            this.TireFlag = false;
            this.TurnSignalFlag = false;
            this.TVFlag = false;
            this.VCDFlag = false;
            this.VinNoFlag = "-";
            this.VinNotMatchFlag = false;
            this.WheelCapsFlag = false;
            this.WheelCapsQty = 0;
            this.WheelFlag = false;
            this.WheelQty = 0;
            this.WheelServiceToolSetFlag = false;
            // This is the last assignment. Any property added to the class later keeps its
            // previous value after DummyGood unless a line for it is added here.
            this.WiperFlag = false;

        }
    }
}
