/*
 * Converts a semicolon-separated string of icon paths into an ArrayList that holds one image per
 * path, in order, each loaded through Utils.LoadImage. Converting back is refused: CanConvertTo
 * returns false and ConvertTo returns null.
 */
using System;
using System.Collections;
using System.Globalization;
using System.ComponentModel;
using Elmerio.TD.Common;

namespace Elmerio.TD.Runtime.Wpf.Emulation
{
  public class IconListConverter : TypeConverter
  {
    public IconListConverter() : base()
    {
    }

    public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
    {
      return sourceType == typeof(string);
    }

    public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
    {
      return false;
    }

    public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
    {
      // A null or non-string value makes the cast yield null, and Split then throws.
      string[] lst = (value as string).Split(';');

      ArrayList arr = new ArrayList();
      foreach (string iconPath in lst)
      {
        arr.Add(Utils.LoadImage(iconPath));
      }

      return arr;
    }

    public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
    {
      return null;
    }
  }
}
