/*
 * Typed wrappers for the output formatter object, one class per formatter kind. Each derived
 * constructor passes a type code such as "DOUBLE" or "DATE" to the base, which writes it into
 * FormatterType unless it already matches. Every formatter-specific property then uses a name
 * prefixed with that code, e.g. "DOUBLE.CountOfDecimals". GenerateCode walks the runtime class's
 * public properties by reflection to emit code for non-default values, and CopyFrom switches
 * FormatterType first when source and target classes differ.
 */
namespace evrilix.ListLabel23.Dom
{
    using System;
    using System.CodeDom;
    using System.Collections;
    using System.Reflection;

    /// <summary>
    /// Holds the shared formatter type plus the code generation and copy logic. It also serves as
    /// the untyped wrapper handed to Helper.SafeFormatterCast, as in the chart title and in
    /// CopyFrom.
    /// </summary>
    public class PropertyOutputFormatterBase : DomItem
	{
        /// <summary>
        /// Used by the typed subclasses to switch the wrapped object to their formatter type. The
        /// item's parent and handle are reused, so the subclass views the same object.
        /// </summary>
        internal PropertyOutputFormatterBase(string formatterType, DomItem item) : base(item.Parent, item.Handle)
        {
            // The write happens only when the stored type differs. Wrapping a "DOUBLE" formatter
            // with PropertyOutputFormatterDouble calls no SetProperty, while wrapping a "DATE" one
            // rewrites its type to "DOUBLE".
            if (FormatterType != formatterType) FormatterType = formatterType;
        }

		internal PropertyOutputFormatterBase(DomItem item)
				: base(item.Parent, item.Handle) { }
        
        /// <summary>
        /// Stored in the object's "FormatterType" property. Because it is internal, the public-only
        /// reflection in GenerateCode never sees it.
        /// </summary>
        internal string FormatterType
        {
            get {return GetProperty("FormatterType");}
            set {SetProperty("FormatterType", value);}
        }

        /// <summary>
        /// Adds statements to the given method that recreate this formatter's non-default settings,
        /// with the variable name obtained through ListLabelCodeDomHelper and objectNames.
        /// </summary>
        internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            // Nothing is generated when the type is empty or "GENERIC".
            if (!String.IsNullOrEmpty(FormatterType) && FormatterType != "GENERIC")
            {
                string objectName = ListLabelCodeDomHelper.GetObjectName(this, ref objectNames, true);

                // The declared variable's type text comes from ToString() on this wrapper.
                CodeVariableDeclarationStatement cv = ListLabelCodeDomHelper.DeclareVariables(ToString(), objectName, prefix, null);
                method.Statements.Add(cv);

                // GetProperties without binding flags returns the public properties of the runtime
                // class, including inherited ones. A PropertyOutputFormatterCurrency therefore
                // also yields the members it inherits from PropertyOutputFormatterDouble.
                PropertyInfo[] pinfos = this.GetType().GetProperties();
                foreach (PropertyInfo pi in pinfos)
                {
                    // Prefixes the reflected name with the type code; for example, "CURRENCY" and
                    // CountOfDecimals give "CURRENCY.CountOfDecimals", matching the names the
                    // getters use.
                    String propertyName = FormatterType + "." + pi.Name;

                    // Names the object lacks under the prefixed form are skipped. The ObjectExists
                    // check lets sub-objects past this gate, yet only plain properties are written
                    // below.
                    if (PropertyExists(propertyName) || ObjectExists(propertyName))
                    {
                        // Only properties with both accessors are emitted: the value is read
                        // through the getter here and handed to WriteValue.
                        if (pi.CanWrite && pi.CanRead)
                        {
                            try
                            {
                                if (PropertyExists(propertyName))
                                {
                                    // Settings still at their default produce no statement, so the
                                    // generated code holds only changed values.
                                    if (PropertyHasDefaultValue(propertyName))
                                    {
                                        continue;
                                    }
                                    // The getter is invoked through reflection, so any exception
                                    // it throws arrives wrapped in TargetInvocationException.
                                    object value = pi.GetValue(this, null);
                                    ListLabelCodeDomHelper.WriteValue(method, pi, value, objectName);
                                }
                            }
                            catch (TargetInvocationException)
                            {
                                // For string properties the failure is treated as a property this
                                // formatter kind lacks, and the loop moves on; for any other
                                // property type it is rethrown.
                                if (pi.PropertyType == typeof(string))
                                {
                                    // property does not exist (assume there are other formatters that don't have all the properties)
                                    continue;
                                }
                                else
                                    throw;
                            }
                        }                        
                    }
                }
            }
        }

        /// <summary>
        /// Copies settings from another formatter. When the classes differ, the target is first
        /// switched to the source's formatter type.
        /// </summary>
        public override void CopyFrom(DomItem source)
        {
            if (!Helper.ObjectsAreOfEqualType(source, this))
            {
                // Setting FormatterType before the cast means SafeFormatterCast is called on an
                // object that already carries the source's type code.
                FormatterType = (source as PropertyOutputFormatterBase).FormatterType;
                // The copy itself is delegated to the wrapper SafeFormatterCast returns for this
                // object.
                Helper.SafeFormatterCast(this).CopyFrom(source);
            }
            else
            {
                // With the same class on both sides, the base DomItem copy runs directly.
                base.CopyFrom(source);
            }

        }
	}

	/// <summary>
	/// Numeric formatter with type code "DOUBLE". The currency formatter reuses all of these
	/// members under its own code.
	/// </summary>
	public class PropertyOutputFormatterDouble : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterDouble(PropertyOutputFormatterBase item): this("DOUBLE", item) { }
        /// <summary>
        /// Lets PropertyOutputFormatterCurrency pass "CURRENCY" while inheriting every numeric
        /// property, which then resolves to "CURRENCY."-prefixed names.
        /// </summary>
        internal PropertyOutputFormatterDouble(string formatterType, DomItem item): base(formatterType, item) { }

        /// <summary>
        /// Unlike the other members, ForceSign uses the unprefixed name and tolerates its absence:
        /// an unknown property reads as empty and writes are dropped.
        /// </summary>
        public string ForceSign
        {
            get { try { return GetProperty("ForceSign"); } catch (LL_UnknownProperty_Exception) { return String.Empty; } }
            set { try { SetProperty("ForceSign", value); } catch (LL_UnknownProperty_Exception) { } }
        }

		public string CountOfDecimals
		{	
			get	
			{	
				return GetProperty(FormatterType + ".CountOfDecimals");			
			}	
			set	
			{
				SetProperty(FormatterType + ".CountOfDecimals", value); 
			}
		}

		public string DecimalSeparatorCharType
		{	
			get	
			{
				return GetProperty(FormatterType + ".DecimalSeparatorCharType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".DecimalSeparatorCharType", value); 
			}
		}

		public string EmptyStringIfZero
		{	
			get	
			{	
				return GetProperty(FormatterType + ".EmptyStringIfZero");			
			}	
			set	
			{
				SetProperty(FormatterType + ".EmptyStringIfZero", value); 
			}
		}

		public string ForceZeroBeforeDecimalSeparator
		{	
			get	
			{	
				return GetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator");			
			}	
			set	
			{
				SetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", value); 
			}
		}

		public string NegativeFormatType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".NegativeFormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".NegativeFormatType", value); 
			}
		}

		public string ThousandsSeparatorCharType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".ThousandsSeparatorCharType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".ThousandsSeparatorCharType", value); 
			}
		}

		public string ExponentialFormat
		{	
			get	
			{
                return GetProperty(FormatterType + ".ExponentialFormat");			
			}	
			set	
			{
				SetProperty(FormatterType + ".ExponentialFormat", value); 
			}
		}

        /// <summary>
        /// Engineering unit
        /// </summary>
        public string Unit
        {
            get
            {
                // Checks existence first, so a formatter without the prefixed Unit property reads
                // as empty instead of throwing; the setter has no such check.
                return PropertyExists(FormatterType + ".Unit") ? GetProperty(FormatterType + ".Unit") : String.Empty;
            }
            set
            {
                SetProperty(FormatterType + ".Unit", value);
            }
        }

        /// <summary>
        ///  Removes trailing zeroes behind the decimal separator.
        /// </summary>
        public string RemoveTrailingZeroes
        {
            get
            {
                // Same existence check as Unit: a missing property reads as an empty string.
                return PropertyExists(FormatterType + ".RemoveTrailingZeroes") ? GetProperty(FormatterType + ".RemoveTrailingZeroes") : String.Empty;
            }
            set
            {
                SetProperty(FormatterType + ".RemoveTrailingZeroes", value);
            }
        }
    }


	/// <summary>
	/// Currency formatter carrying all numeric settings of the double formatter under the
	/// "CURRENCY" prefix, plus the currency symbol and positive format.
	/// </summary>
	public class PropertyOutputFormatterCurrency : PropertyOutputFormatterDouble
	{
        /// <summary>
        /// Calls the internal double-formatter constructor, so the stored type becomes "CURRENCY"
        /// rather than "DOUBLE".
        /// </summary>
        public PropertyOutputFormatterCurrency(PropertyOutputFormatterBase item): base("CURRENCY", item) { }


		public string CurrencySymbol
		{	
			get	
			{	
				return GetProperty(FormatterType + ".CurrencySymbol");			
			}	
			set	
			{
				SetProperty(FormatterType + ".CurrencySymbol", value); 
			}
		}

		public string PositiveFormatType
		{	
			get	
			{
                return GetProperty(FormatterType + ".PositiveFormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".PositiveFormatType", value); 
			}
		}

        /// <summary>
        /// Engineering unit
        /// </summary>
        public new string Unit
        {
            // Hides the inherited Unit: this getter always returns empty and the setter does
            // nothing. The hiding is non-virtual, so code holding this object as
            // PropertyOutputFormatterDouble still reaches the inherited Unit.
            get
            {
                return String.Empty;
            }
            set
            {}
        }
	}

	/// <summary>
	/// Date formatter with type code "DATE", exposing the format template and format type.
	/// </summary>
	public class PropertyOutputFormatterDate : PropertyOutputFormatterBase
    {
        public PropertyOutputFormatterDate(PropertyOutputFormatterBase item): base("DATE", item) { }

        public string FormatTemplate
        {
            get
            {
                return GetProperty(FormatterType + ".FormatTemplate");
            }
            set
            {
                SetProperty(FormatterType + ".FormatTemplate", value);
            }
        }

        /// <summary>
        /// Reports the unprefixed names "FormatTemplate" and "FormatType" as existing without
        /// asking the object. Every other name, including prefixed ones like "DATE.FormatTemplate",
        /// goes to the base check.
        /// </summary>
        public override bool PropertyExists(string propertyName)
        {
            switch (propertyName)
            {
                case "FormatTemplate":
                    return true;

                case "FormatType":
                    return true;

                default:
                    return base.PropertyExists(propertyName);
            }
        }

        public string FormatType
        {
            get { return GetProperty(FormatterType + ".FormatType"); }
            set { SetProperty(FormatterType + ".FormatType", value); }
        }
    }

    /// <summary>
    /// Wraps one date or time part of the date-time formatter. Its names carry no prefix because
    /// the wrapped object is already the prefixed sub-object.
    /// </summary>
    public class PropertyDateTimeFormat : DomItem
    {
        public PropertyDateTimeFormat(DomItem item) : base(item.Parent, item.Handle) { }

        public string FormatTemplate
        {
            get
            {
                return GetProperty("FormatTemplate");
            }
            set
            {
                SetProperty("FormatTemplate", value);
            }
        }

        public string FormatType
        {
            get { return GetProperty("FormatType"); }
            set { SetProperty("FormatType", value); }
        }
    }

    /// <summary>
    /// Time formatter with type code "TIME". It has the same template and format-type pair as the
    /// date formatter, without the PropertyExists override.
    /// </summary>
    public class PropertyOutputFormatterTime : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterTime(PropertyOutputFormatterBase item): base("TIME", item) { }


		public string FormatTemplate
		{	
			get	
			{	
				return GetProperty(FormatterType + ".FormatTemplate");			
			}	
			set	
			{
				SetProperty(FormatterType + ".FormatTemplate", value); 
			}
		}

		public string FormatType
		{	
			get	
			{
				return GetProperty(FormatterType + ".FormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".FormatType", value); 
			}
		}
	}

    /// <summary>
    /// Date-time formatter with type code "DATETIME", exposing separate date and time parts, the
    /// separator and the TimeAtLeft setting.
    /// </summary>
    public class PropertyOutputFormatterDateTime : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterDateTime(PropertyOutputFormatterBase item): base("DATETIME", item) { }

		public PropertyDateTimeFormat Date
		{	
			get	
			{
				// Fetches the "DATETIME.Date" sub-object and wraps it, making a new wrapper on
				// every access.
				return new PropertyDateTimeFormat(GetObject(FormatterType + ".Date", true));
			}	
		}

		public PropertyDateTimeFormat Time
		{	
			get	
			{
				return new PropertyDateTimeFormat(GetObject(FormatterType + ".Time", true));
			}	
		}

		public string Separator
		{	
			get	
			{
				return GetProperty(FormatterType + ".Separator");			
			}	
			set	
			{
				SetProperty(FormatterType + ".Separator", value); 
			}
		}

		public string TimeAtLeft
		{	
			get	
			{
				return GetProperty(FormatterType + ".TimeAtLeft");			
			}	
			set	
			{
				SetProperty(FormatterType + ".TimeAtLeft", value); 
			}
		}
	}

    /// <summary>
    /// Percentage formatter with type code "PERCENTAGE". It repeats the numeric settings of the
    /// double formatter as its own members, since it does not derive from it.
    /// </summary>
    public class PropertyOutputFormatterPercentage : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterPercentage(PropertyOutputFormatterBase item): base("PERCENTAGE", item) { }

        public string ForceSign
        {
            // ForceSign and MultiplyBy100 use unprefixed names and swallow an unknown-property
            // error, giving empty on read and a no-op on write.
            get { try { return GetProperty("ForceSign"); } catch (LL_UnknownProperty_Exception) { return String.Empty; } }
            set { try { SetProperty("ForceSign", value); } catch (LL_UnknownProperty_Exception) { } }
        }
        
        public string MultiplyBy100
        {
            get { try { return GetProperty("MultiplyBy100"); } catch (LL_UnknownProperty_Exception) { return String.Empty; } }
            set { try { SetProperty("MultiplyBy100", value); } catch (LL_UnknownProperty_Exception) { } }
        }
        
		public string CountOfDecimals
		{	
			get	
			{	
				return GetProperty(FormatterType + ".CountOfDecimals");			
			}	
			set	
			{
				SetProperty(FormatterType + ".CountOfDecimals", value); 
			}
		}

		public string DecimalSeparatorCharType
		{	
			get	
			{
				return GetProperty(FormatterType + ".DecimalSeparatorCharType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".DecimalSeparatorCharType", value); 
			}
		}

		public string EmptyStringIfZero
		{	
			get	
			{	
				return GetProperty(FormatterType + ".EmptyStringIfZero");			
			}	
			set	
			{
				SetProperty(FormatterType + ".EmptyStringIfZero", value); 
			}
		}

		public string ForceZeroBeforeDecimalSeparator
		{	
			get	
			{	
				return GetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator");			
			}	
			set	
			{
				SetProperty(FormatterType + ".ForceZeroBeforeDecimalSeparator", value); 
			}
		}

		public string NegativeFormatType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".NegativeFormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".NegativeFormatType", value); 
			}
		}

		public string ThousandsSeparatorCharType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".ThousandsSeparatorCharType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".ThousandsSeparatorCharType", value); 
			}
		}
	}

    /// <summary>
    /// Degree formatter with type code "DEGREE", exposing decimal, format type, input data type and
    /// empty-part settings.
    /// </summary>
    public class PropertyOutputFormatterDegree : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterDegree(PropertyOutputFormatterBase item): base("DEGREE", item) { }
        
		public string CountOfDecimals
		{	
			get	
			{	
				return GetProperty(FormatterType + ".CountOfDecimals");			
			}	
			set	
			{
				SetProperty(FormatterType + ".CountOfDecimals", value); 
			}
		}

		public string DecimalSeparatorCharType
		{	
			get	
			{
				return GetProperty(FormatterType + ".DecimalSeparatorCharType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".DecimalSeparatorCharType", value); 
			}
		}

		public string EmptyStringIfZero
		{	
			get	
			{	
				return GetProperty(FormatterType + ".EmptyStringIfZero");			
			}	
			set	
			{
				SetProperty(FormatterType + ".EmptyStringIfZero", value); 
			}
		}

		public string FormatType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".FormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".FormatType", value); 
			}
		}

		public string InputDataType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".InputDataType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".InputDataType", value); 
			}
		}

		public string OmitEmptyParts
		{	
			get	
			{	
				return GetProperty(FormatterType + ".OmitEmptyParts");			
			}	
			set	
			{
				SetProperty(FormatterType + ".OmitEmptyParts", value); 
			}
		}
	}

    /// <summary>
    /// Date difference formatter whose type code is "DATEDIFF", not the class name.
    /// </summary>
    public class PropertyOutputFormatterDateTimeDiff : PropertyOutputFormatterBase
	{
        public PropertyOutputFormatterDateTimeDiff(PropertyOutputFormatterBase item): base("DATEDIFF", item) { }

		public string FormatType
		{	
			get	
			{	
				return GetProperty(FormatterType + ".FormatType");			
			}	
			set	
			{
				SetProperty(FormatterType + ".FormatType", value); 
			}
		}
	}
}
