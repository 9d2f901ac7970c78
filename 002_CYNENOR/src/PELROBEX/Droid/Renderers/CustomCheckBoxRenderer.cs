/*
 * Tints the XLabs checkbox's native button black by giving it a ColorStateList after the base
 * renderer has created the control.
 */
using System;
using Android.Content.Res;
using Android.Graphics;
using Xamarin.Forms.Platform.Android;
using XLabs.Forms.Controls;

namespace PELROBEX.Droid.Renderers
{
    public class CustomCheckBoxRenderer : XLabs.Forms.Controls.CheckBoxRenderer
    {

        protected override void OnElementChanged(ElementChangedEventArgs<CheckBox> e)
        {
            base.OnElementChanged(e);

            // A ColorStateList takes the first entry that matches. Since enabled and not-enabled
            // together cover every state, the first two rows decide the colour.
            var colorStates = new int[][]
            {
                new int[] {Android.Resource.Attribute.Enabled},
                new int[] {-Android.Resource.Attribute.Enabled},
                new int[] {-Android.Resource.Attribute.StateChecked},
                new int[] {Android.Resource.Attribute.StatePressed},
            };

            int[] colors = new int[] { (int)Color.Black, (int)Color.Black, (int) Color.Black, (int) Color.Black};


            var colorStateList = new ColorStateList(colorStates, colors);
            // Tints the check mark through the control's ButtonTintList property.
            Control.ButtonTintList = colorStateList; //Setting the checkbox color
        }

    }
}
