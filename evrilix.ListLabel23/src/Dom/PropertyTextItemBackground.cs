/*
 * Wraps the background of a text item: a style, up to three colors, a fill pattern and a bitmap
 * drawing. All of these except the bitmap are plain strings, read and written by property name on
 * the wrapped item.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Text item background.</summary>
    /// <remarks>The style of the text item background.</remarks>
    public class PropertyTextItemBackground: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyTextItemBackground(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Text item background style.</summary>
        public String Style
        {
            get
            {
                return GetProperty("Style");
            }
            set
            {
                SetProperty("Style", value);
            }
        }

        /// <summary>Set the bitmap file.</summary>
        public PropertyDrawingContents Bitmap
        {
            get
            {
                // Each read creates a new PropertyDrawingContents around the child object named
                // Bitmap, so two reads give distinct wrappers. There is no setter; changes are
                // made through the returned object.
                return new PropertyDrawingContents(GetObject("Bitmap", true));
            }
        }

        /// <summary>Background color.</summary>
        public String Color
        {
            get
            {
                return GetProperty("Color");
            }
            set
            {
                SetProperty("Color", value);
            }
        }

        /// <summary>Second background color.</summary>
        public String Color2
        {
            // Color2 and Color3 use keys separate from Color and are stored as given, with no
            // conversion or validation in this class.
            get
            {
                return GetProperty("Color2");
            }
            set
            {
                SetProperty("Color2", value);
            }
        }

        /// <summary>Third background color.</summary>
        public String Color3
        {
            get
            {
                return GetProperty("Color3");
            }
            set
            {
                SetProperty("Color3", value);
            }
        }

        /// <summary>Fill pattern.</summary>
        public String Pattern
        {
            get
            {
                return GetProperty("Pattern");
            }
            set
            {
                SetProperty("Pattern", value);
            }
        }
    }
}
