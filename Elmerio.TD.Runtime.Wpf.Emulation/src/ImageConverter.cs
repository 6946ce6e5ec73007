/*
 * TypeConverter that builds an image by passing the value, as a string, to Utils.LoadImage; the
 * as-cast turns any non-string value into null before the call.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using Elmerio.TD.Runtime.Wpf.Emulation;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
    public class ImageConverter : TypeConverter
    {
        public ImageConverter() { }

        /// <summary>
        /// Answers true for every source type, so ConvertFrom may be called with values of any
        /// type.
        /// </summary>
        public override bool CanConvertFrom( ITypeDescriptorContext context, Type sourceType )
        {
            return true;
        }

        public override bool CanConvertTo( ITypeDescriptorContext context, Type destinationType )
        {
            return true;
        }

        public override object ConvertFrom( ITypeDescriptorContext context, CultureInfo culture, object value )
        {
            return Utils.LoadImage( value as string );
        }

        public override object ConvertTo( ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType )
        {
            return null;
        }
    }
}
