using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying scale labels.</summary>
    public class PropertyScaleLabels: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyScaleLabels(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Controls the visibility of the gauge labels.</summary>
        public String Visible
        {
            get
            {
                // Visibility is kept as a string, which may be a formula.
                return GetProperty("Visible");
            }
            set
            {
                SetProperty("Visible", value);
            }
        }

        /// <summary>Controls text alignment.</summary>
        /// <remarks>If the element does not have this property, an empty string is returned and setting the value has no effect.</remarks>
        public String Alignment
        {
            get
            {
                // Not every element that exposes scale labels has Alignment, so an unknown
                // property reads as an empty string instead of throwing.
                try
                {
                    return GetProperty("Alignment");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    // An empty string here cannot be told apart from a stored empty value.
                    return string.Empty;
                }
            }
            set
            {
                // Setting an unknown property is ignored silently, so the write may have no
                // effect.
                try
                {
                    SetProperty("Alignment", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>Default output formatter for the element.</summary>
        /// <remarks>If the method <see cref="PropertyOutputFormatterBase.SetType"/> is called for this output formatter, a new formatter with a type derived from the base type (for example, <see cref="PropertyOutputFormatterCurrency"/> for <see cref="PropertyOutputFormatterNumeric"/> or type <see cref="PropertyOutputFormatterUserDefined"/> for any kind of output formatter) is converted to the desired new type. Only methods and properties supported by both types remain unchanged. All other property values are initialized to their respective default values.</remarks>
        /// <seealso cref="PropertyOutputFormatterBase.SetType"/>
        public PropertyOutputFormatterBase OutputFormatter
        {
            get
            {
                // SafeFormatterCast may return a derived formatter type.
                return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true)));
            }
        }

        /// <summary>Text rotation.</summary>
        public String Rotated
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("Rotated");
            }
            set
            {
                SetProperty("Rotated", value);
            }
        }

        ///<summary>Toggles font size adjustment of the labels.</summary>
        public string SizeAdjustment
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("SizeAdjustment");
            }
            set
            {
                SetProperty("SizeAdjustment", value);
            }
        }

        /// <summary>Range of values for which labels are shown.</summary>
        public PropertyDisplayRange DisplayRange
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyDisplayRange(GetObject("DisplayRange", true));
            }
        }

        /// <summary>Class to specify the scale labels font.</summary>
        public PropertyFont Font
        {
            get
            {
                // A new font wrapper is returned on each access.
                return new PropertyFont(GetObject("Font", true));
            }
        }
    }
}
