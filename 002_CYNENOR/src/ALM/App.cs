using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;
using ALM.DTO;
using ALM.DTO.DTOs;
using ALM.Views;
using Newtonsoft.Json;
using Xamarin.Forms;
using XLabs.Ioc;

namespace ALM
{
    public class App : Application
    {
        public static UserAccountDTO UserAccount { get; set; } = new UserAccountDTO();
        public static SimpleContainer SimpleContainer { get; set; }
        public static List<StackObjectDTO> PageStack { get; } = new List<StackObjectDTO>();
        /// <summary>
        /// Manufacturers whose buttons and labels need extra padding.
        /// </summary>
        public static List<string> BrandWithAdditionPadding { get; } = new List<string>();

        public App(bool fromNotification = false, bool needLogin = false)
        {
            MainPage = new MainPage(logout: needLogin, auto_detail: fromNotification);
        }

        /// <summary>
        /// Asks the main API for a LiveBid token of the signed-in user (sent with the bearer token).
        /// </summary>
        public static async Task<string> GenerateToken()
        {
            HttpResponseMessage response = await HttpClientExtension.HttpClientInstance.SendAsyncWithToken(API.BaseUrl + API.GetLiveBidToken, HttpMethod.Get);
            return JsonConvert.DeserializeObject<string>(await response.Content.ReadAsStringAsync());
        }

        public static void ClearStack()
        {
            PageStack.Clear();
        }
    }
}
