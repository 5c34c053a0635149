using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>Class for specifying settings of gauges.</summary>
    public class PropertyGaugeDefinition: DomItem
    {
        /// <summary>Should not be called manually.</summary>
        internal PropertyGaugeDefinition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>Copies the properties of a source instance, starting with the gauge style.</summary>
        /// <param name="source">Source instance.</param>
        public override void CopyFrom(DomItem source)
        {
            // Style is copied before the base copy, so the other properties are written while the
            // target already has the source's style.
            Style = (source as PropertyGaugeDefinition).Style;
            // Throws NullReferenceException if source is not a PropertyGaugeDefinition, because
            // the 'as' cast then returns null.
            base.CopyFrom(source);
        }

        /// <summary>Start value of the gauge scale.</summary>
        /// <remarks>Returns <c>null</c> if the element does not have this property.</remarks>
        public PropertyStartValue StartValue
        {
            get
            {
                try
                {
                    // Not every gauge element has a StartValue child, so callers must handle null.
                    return new PropertyStartValue(GetObject("StartValue", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>Class for specifying the gauge's frame.</summary>
        public PropertyAlphaBlendableItem Frame
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyAlphaBlendableItem(GetObject("Frame", true));
            }
        }

        /// <summary>Class for specifying the gauge's glass effect.</summary>
        public PropertyAlphaBlendableItem Glass
        {
            get
            {
                // A new wrapper is returned on each access; Glass and Frame share the
                // PropertyAlphaBlendableItem type.
                return new PropertyAlphaBlendableItem(GetObject("Glass", true));
            }
        }

        /// <summary>Class for specifying the gauge's scale labels.</summary>
        public PropertyScaleLabels ScaleLabels
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyScaleLabels(GetObject("ScaleLabels", true));
            }
        }

        /// <summary>Class for specifying the gauge pointer.</summary>
        public PropertyPointer Pointer
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyPointer(GetObject("Pointer", true));
            }
        }

        /// <summary>Class for specifying the gauge's tick marks.</summary>
        public PropertyTickmarksExt Tickmarks
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyTickmarksExt(GetObject("Tickmarks", true));
            }
        }

        /// <summary>Automatic white space before scale range.</summary>
        public String WhiteSpaceBeforeScaleRange
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("WhiteSpaceBeforeScaleRange");
            }
            set
            {
                SetProperty("WhiteSpaceBeforeScaleRange", value);
            }
        }

        /// <summary>Automatic white space after scale range.</summary>
        public String WhiteSpaceAfterScaleRange
        {
            get
            {
                // Raw string pass-through.
                return GetProperty("WhiteSpaceAfterScaleRange");
            }
            set
            {
                SetProperty("WhiteSpaceAfterScaleRange", value);
            }
        }

        /// <summary>Maximum value of scale.</summary>
        public PropertyScaleLimits MaximumValue
        {
            get
            {
                // A new wrapper is returned on each access; MaximumValue and MinimumValue share
                // the PropertyScaleLimits type.
                return new PropertyScaleLimits(GetObject("MaximumValue", true));
            }
        }

        /// <summary>Class for specifying the minimum value of the scale.</summary>
        public PropertyScaleLimits MinimumValue
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyScaleLimits(GetObject("MinimumValue", true));
            }
        }

        /// <summary>Rotation angle of the scale range.</summary>
        /// <exception cref="LL_UnknownProperty_Exception">The indicator element does not have this property, e.g. when the version of the underlying ListLabel core is not at least 23.3 (Subversion &gt;= 3302).</exception>
        public string ScaleRangeRotationAngle
        {
            get
            {
                // Only TargetInvocationException is caught here, and it yields null rather than
                // the empty string that other optional properties return.
                try
                {
                    return GetProperty("ScaleRangeRotationAngle");
                }
                catch (System.Reflection.TargetInvocationException)
                {
                    return null;
                }
            }
            set
            {
                // The setter has no try block, so any exception from SetProperty propagates.
                SetProperty("ScaleRangeRotationAngle", value);
            }
        }

        /// <summary>Class for defining signal ranges.</summary>
        public PropertySignalRanges SignalRanges
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertySignalRanges(GetObject("SignalRanges", true));
            }
        }

        /// <summary>Side labels.</summary>
        public PropertyLabels Labels
        {
            get
            {
                // A new wrapper is returned on each access.
                return new PropertyLabels(GetObject("Labels", true));
            }
        }

        /// <summary>Indicator value formula.</summary>
        public String Value
        {
            get
            {
                // Formula text, stored unchanged.
                return GetProperty("Value");
            }
            set
            {
                SetProperty("Value", value);
            }
        }

        /// <summary>Gauge design.</summary>
        public String Style
        {
            get
            {
                // CopyFrom copies this property before all the others.
                return GetProperty("Style");
            }
            set
            {
                SetProperty("Style", value);
            }
        }

        /// <summary>Gauge width-height relation.</summary>
        /// <remarks>If the element does not have this property, an empty string is returned and setting the value has no effect.</remarks>
        public String WidthHeightRelation
        {
            get
            {
                // Optional property: if unknown, it reads as an empty string.
                try
                {
                    return GetProperty("WidthHeightRelation");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    // A write to an unknown property is ignored silently.
                    SetProperty("WidthHeightRelation", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>Design scheme of the gauge.</summary>
        /// <remarks>If the element does not have this property, an empty string is returned and setting the value has no effect.</remarks>
        public String DesignScheme
        {
            get
            {
                try
                {
                    // Optional property: if unknown, it reads as an empty string.
                    return GetProperty("DesignScheme");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    // A write to an unknown property is ignored silently.
                    SetProperty("DesignScheme", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
