using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace AltaTix.Resources
{
    public static class CultureInfoExtension
    {
        // we list the languages whose text is rendered in a vertical (top to bottom) direction
        private static readonly HashSet<string> _VerticalWritingCultures = new() { "zh", "ja", "ko" };

        // we determine the text direction from the language (first 2 letters of the language code)
        public static bool TextIsRenderedTopToBottom(this CultureInfo cultureInfo)
        {
            return _VerticalWritingCultures.Contains(cultureInfo.TwoLetterISOLanguageName);
        }

        // RTL: Right to left
        public static bool TextIsRenderedRightToLeft(this CultureInfo cultureInfo)
        {
            return cultureInfo.TextInfo.IsRightToLeft;
        }

        // LTR: Left to right
        public static bool TextIsRenderedLeftToRight(this CultureInfo cultureInfo)
        {
            return TextIsRenderedRightToLeft(cultureInfo) == false && TextIsRenderedTopToBottom(cultureInfo) == false;
        }
    }
}
