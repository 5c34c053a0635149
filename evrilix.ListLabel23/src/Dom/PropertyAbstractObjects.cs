using System;
using System.Linq;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Represents the Ruler.RepresentationCodes element that is a child element to a Ruler object.
	/// </summary>
	public class PropertyRepresentationCodes : DomItem
	{
		/// <summary>
		/// This wrapper shares the parent and handle of the given item. Reads and writes act on the
		/// same underlying element, not on a copy.
		/// </summary>
		internal PropertyRepresentationCodes(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets the character that signals the end of an condition.
		/// </summary>
		public string CondEnd
		{
			get { return GetProperty("CondEnd"); }
			set { SetProperty("CondEnd", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character that separates parts of a condition.
		/// </summary>
		public string CondSep
		{
			get { return GetProperty("CondSep"); }
			set { SetProperty("CondSep", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character that signals the beginning of an condition.
		/// </summary>
		public string CondStart
		{
			get { return GetProperty("CondStart"); }
			set { SetProperty("CondStart", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character that separates expressions.
		/// </summary>
		public string ExprSep
		{
			get { return GetProperty("ExprSep"); }
			set { SetProperty("ExprSep", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character that locks the next character from beeing interpreted.
		/// </summary>
		public string LockNextChar
		{
			get { return GetProperty("LockNextChar"); }
			set { SetProperty("LockNextChar", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character used as phantom space.
		/// </summary>
		public string PhantomSpace
		{
			get { return GetProperty("PhantomSpace"); }
			set { SetProperty("PhantomSpace", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character used for line-breaks.
		/// </summary>
		public string Ret
		{
			get { return GetProperty("Ret"); }
			set { SetProperty("Ret", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character used for tabulators.
		/// </summary>
		public string Tab
		{
			get { return GetProperty("Tab"); }
			set { SetProperty("Tab", value); }
		}
	}


	/// <summary>
	/// Represents the Ruler.TextQuoteCodes element that is a child element to a Ruler object.
	/// </summary>
	public class PropertyTextQuoteCodes : DomItem
	{
		internal PropertyTextQuoteCodes(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets the character that signals the end of a constant text.
		/// </summary>
		public string End
		{
			get { return GetProperty("End"); }
			set { SetProperty("End", value); }
		}
		

		/// <summary>
		/// Gets/Sets the character that signals the beginning of a constant text.
		/// </summary>
		public string Start
		{
			get { return GetProperty("Start"); }
			set { SetProperty("Start", value); }
		}
	}


	/// <summary>
	/// Represents the Grid property that is a child element to LL Layouts.
	/// </summary>
	public class PropertyGrid : DomItem
	{
		internal PropertyGrid(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets the visibility of the onscreen grid.
		/// </summary>
		public string Show
		{
			get { return GetProperty("Show"); }
			set { SetProperty("Show", value); }
		}
		

		/// <summary>
		/// Gets/Sets whether the objects do not get moved / sized are to be moved/sized to the nearest grid point.
		/// </summary>
		public string Snap
		{
			get { return GetProperty("Snap"); }
			set { SetProperty("Snap", value); }
		}
		

		/// <summary>
		/// Gets the x or y dimensions of the grid.
		/// </summary>
		public PropertySize Spacing
		{
			get { return new PropertySize(GetObject("Spacing", true)); }
		}
	}


	/// <summary>
	/// Represents the PropertyLayoutBase element that is a child element to a Layout object.
	/// </summary>
	public class PropertyLayoutBase : DomItem
	{
		/// <summary>
		/// Holds the cached RulerGuides wrapper. It stays null until the property is first read.
		/// </summary>
		private PropertyRulerGuides rulerGuides;

		internal PropertyLayoutBase(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets a Grid object that represents the grid dimensions and visibility in the listlabel designer.
		/// </summary>
		public PropertyGrid Grid
		{
			get { return new PropertyGrid(GetObject("Grid", true)); }
		}

		/// <summary>
		/// Gets a RulerGuides object that represents the Ruler guidelines in the listlabel designer.
		/// </summary>
		public PropertyRulerGuides RulerGuides
		{
			get
			{
				// The RulerGuides wrapper is created on first access and then reused for the life
				// of this object. Grid, by contrast, returns a new wrapper on every call.
				if (rulerGuides == null)
				{
					rulerGuides = new PropertyRulerGuides(GetObject("RulerGuides", true));
				}
				return rulerGuides;
			}
		}
	}


	/// <summary>
	/// Represents a Settings element that is a child element to a ListLabel Object.
	/// </summary>
	public class PropertySettings : DomItem
	{
		internal PropertySettings(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets the date and time when the project has been written.
		/// </summary>
		public string Created
		{
			// Read-only: this wrapper offers no setter for Created.
			get { return GetProperty("Created"); }
		}

		/// <summary>
		/// Gets/Sets the number of digits after the decimal point when printing of numbers.
		/// </summary>
		public string Decimals
		{
			get { return GetProperty("Decimals"); }
			set { SetProperty("Decimals", value); }
		}

		/// <summary>
		/// Gets/Sets the default destination for generating a Layout.
		/// </summary>
		public string DefaultDestination
		{
			get { return GetProperty("DefaultDestination"); }
			set { SetProperty("DefaultDestination", value); }
		}

		/// <summary>
		/// Gets the file-version of the project (not equal to the version of listLabel).
		/// </summary>
		public string FileVersion
		{
			get { return GetProperty("FileVersion"); }
		}

		/// <summary>
		/// Gets the LCID of the project.
		/// </summary>
		public string LocaleID
		{
			// The project stores this value under the name "LCID".
			get { return GetProperty("LCID"); }
		}

		/// <summary>
		/// Gets/Sets the maximum depth of the PDF outline or 0 to use global default.
		/// </summary>
		public string MaxPdfOutlineDepth
		{
			// The stored property name uses "PDF" in capitals.
			get { return GetProperty("MaxPDFOutlineDepth"); }
			set { SetProperty("MaxPDFOutlineDepth", value); }
		}

		/// <summary>
		/// Gets/Sets the maximum count of index entries for PDF outline or 0 to use global default.
		/// </summary>
		public string MaxPdfIndexDepth
		{
			get { return GetProperty("MaxPDFIndexDepth"); }
			set { SetProperty("MaxPDFIndexDepth", value); }
		}

		/// <summary>
		/// Gets the units in which documents are measured, either cm (centimeters) or inch.
		/// </summary>
		public string Metrics
		{
			get { return GetProperty("Metrics"); }
		}

		/// <summary>
		/// Gets the DefaultFont element contained in the Properties element of a Settings object.
		/// </summary>
		public PropertyFont DefaultFont
		{
			get { return new PropertyFont(GetObject("DefaultFont", true)); }
		}

		/// <summary>
		/// Gets the RepresentationCodes element contained in the Properties element of a Settings object.
		/// </summary>
		public PropertyRepresentationCodes RepresentationCodes
		{
			get { return new PropertyRepresentationCodes(GetObject("RepresentationCodes", true)); }
		}

		/// <summary>
		/// Gets the TextQuoteCodes element contained in the Properties element of a Settings object.
		/// </summary>
		public PropertyTextQuoteCodes TextQuoteCodes
		{
			get { return new PropertyTextQuoteCodes(GetObject("TextQuoteCodes", true)); }
		}
	}


	/// <summary>
	/// Represents a Line element that is a child element to a deeper structure of properties that are grouped into a FrameLine element.
	/// </summary>
	public class PropertyLine : DomItem
	{
		internal PropertyLine(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets the visibility of the line.
		/// </summary>
		public string Visible
		{
			get { return GetProperty("Visible"); }
			set { SetProperty("Visible", value); }
		}
		

		/// <summary>
		///Gets/Sets the color of the line.
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}
		

		/// <summary>
		/// Gets/Sets the type of the line.
		/// </summary>
		public string LineType
		{
			get { return GetProperty("LineType"); }
			set { SetProperty("LineType", value); }
		}
		

		/// <summary>
		/// Gets/Sets the width of the line.
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
	}


	/// <summary>
	/// Represents a FrameLine element that is a child element to a deeper structure of properties that are grouped into a Frame element.
	/// </summary>
	public class PropertyFrameLine : DomItem
	{
		internal PropertyFrameLine(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets the space between object and frame line.
		/// </summary>
		public string Space
		{
			get { return GetProperty("Space"); }
			set { SetProperty("Space", value); }
		}

		/// <summary>
		/// Gets the element containing Line dimensions of the frame.
		/// </summary>
		public PropertyLine Line
		{
			get { return new PropertyLine(GetObject("Line", true)); }
		}
	}


	/// <summary>
	/// Represents a Frame element that is a child element to a deeper structure of properties that are grouped into a Fill object.
	/// </summary>
	public class PropertyFrame : DomItem
	{
		internal PropertyFrame(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets whether borders are mirrored or not in double-sided printing.
		/// </summary>
		public string Layout
		{
			get { return GetProperty("Layout"); }
			set { SetProperty("Layout", value); }
		}

		/// <summary>
		/// Gets the FrameLine element for the left hand side of the frame.
		/// </summary>
		public PropertyFrameLine Left
		{
			get { return new PropertyFrameLine(GetObject("Left", true)); }
		}

		/// <summary>
		/// Gets the FrameLine element for the upper border of the frame.
		/// </summary>
		public PropertyFrameLine Top
		{
			get { return new PropertyFrameLine(GetObject("Top", true)); }
		}

		/// <summary>
		/// Gets the FrameLine element for the right hand side of the frame.
		/// </summary>
		public PropertyFrameLine Right
		{
			get { return new PropertyFrameLine(GetObject("Right", true)); }
		}

		/// <summary>
		/// Gets the FrameLine element for the lower border of the frame.
		/// </summary>
		public PropertyFrameLine Bottom
		{
			get { return new PropertyFrameLine(GetObject("Bottom", true)); }
		}
	}


	/// <summary>
	/// Represents a Frame element which contains the ListKeepFrameWhenNotSelected ancestor element.
	/// </summary>
	public class PropertyFrameExt : PropertyFrame
	{
		/// <summary>
		/// Adds Default to a frame. All other frame parts are inherited unchanged.
		/// </summary>
		internal PropertyFrameExt(DomItem item) : base(item) { }

		/// <summary>
		/// Gets/Sets (via ListKeepFrameWhenNotSelected) whether the default Frame settings of LL Table should be used.
		/// </summary>
		public string Default
		{
			get { return GetProperty("Default"); }
			set { SetProperty("Default", value); }
		}
	}


	/// <summary>
	/// Represents a Filling element.
	/// </summary>
	public class PropertyFilling : DomItem
	{
		internal PropertyFilling(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the Style of the BarCodeFilling.
		/// </summary>
		public string Style
		{
			get
			{
				// Not every filling carries a Style. An unknown property reads as an empty string.
				try
				{
					return GetProperty("Style");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Style", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets the Color of the BarCodeFilling.
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}
	}


	/// <summary>
	/// Represents a RelativeRadiusOfParallelPart element.
	/// </summary>
	public class PropertyRelativeRadiusOfParallelPart : DomItem
	{
		internal PropertyRelativeRadiusOfParallelPart(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the radius percentage.
		/// </summary>
		public string Contents
		{
			// Contents maps to the RadiusPercentage property.
			get { return GetProperty("RadiusPercentage"); }
			set { SetProperty("RadiusPercentage", value); }
		}
	
		/// <summary>
		/// Gets/Sets the percentage of the parallel part.
		/// </summary>
		public string PercentageOfParallelPart
		{
			get { return GetProperty("PercentageOfParallelPart"); }
			set { SetProperty("PercentageOfParallelPart", value); }
		}
	}

	/// <summary>
	/// Represents a PropertyFilling element that may contain a Pattern, Backcolor, ForeColor and Alpha-Galue
	/// </summary>
	public class PropertyFillingExt : PropertyFilling
	{
		internal PropertyFillingExt(DomItem item) : base(item) { }

		/// <summary>
		/// Gets/Sets the Pattern.
		/// </summary>
		public string Pattern
		{
			get
			{
				// Pattern, Color2, Color3 and Alpha may be absent from a given filling element.
				// Reads then return an empty string and writes are dropped without error.
				try
				{
					return GetProperty("Pattern");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Pattern", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets the BackColor of the Object.
		/// </summary>
		public string Color2
		{
			get
			{
				try
				{
					return GetProperty("Color2");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color2", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets the BackColor of the Object
		/// </summary>
		public string Color3
		{
			get
			{
				try
				{
					return GetProperty("Color3");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Color3", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Gets/Sets the alpha-value of layers.
		/// </summary>
		public string Alpha
		{
			get
			{
				try
				{
					return GetProperty("Alpha");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Alpha", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}
	}

	/// <summary>
	/// Represents a Filling element with a bitmap.
	/// </summary>
	public class PropertyFillingWithBitmap : PropertyFillingExt
	{
		internal PropertyFillingWithBitmap(DomItem item) : base(item) { }

		/// <summary>
		/// Gets the bitmap of the filling.
		/// </summary>
		public PropertyDrawingContents Bitmap
		{
			get
			{
				// Returns null rather than throwing when the filling has no Bitmap element, so
				// callers must check the result.
				try
				{
					return new PropertyDrawingContents(GetObject("Bitmap", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
	}

	/// <summary>
	/// Represents the frame of a rectangle.
	/// </summary>
	public class PropertyRectangleFrame : DomItem
	{
		internal PropertyRectangleFrame(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the visibility of a frame
		/// </summary>
		public string Style
		{
			get { return GetProperty("Style"); }
			set { SetProperty("Style", value); }
		}

		/// <summary>
		/// Gets/Sets the frame color.
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Gets/Sets the width of a frame
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
	}


	/// <summary>
	/// Represents the shadow to a GuideLine.
	/// </summary>
	public class PropertyShadow : DomItem
	{
		internal PropertyShadow(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the visibility of a Shadow
		/// </summary>
		public string Style
		{
			get { return GetProperty("Style"); }
			set { SetProperty("Style", value); }
		}

		/// <summary>
		/// Gets/Sets the pattern of a Shadow.
		/// </summary>
		public string Pattern
		{
			get { return GetProperty("Pattern"); }
			set { SetProperty("Pattern", value); }
		}

		/// <summary>
		/// Gets/Sets the color of a Shadow
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}

		/// <summary>
		/// Gets/Sets the width of a Shadow
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}
	}


	/// <summary>
	/// Represents the font of an object.
	/// </summary>
	public class PropertyFont : DomItem
	{
		internal PropertyFont(DomItem item) : base(item.Parent,item.Handle) { }


		/// <summary>
		/// Sets the font via a system.drawing.font.
		/// </summary>
		/// <param name="newFont">Contains the font to set.</param>
		public void SetFont(System.Drawing.Font newFont)
		{
			// The current NoAutoPropertyCorrection value is saved so it can be restored once all
			// font values are written. Setting it to 1 keeps the same setting in force across the
			// seven writes below.
			nint currentValue = Parent.Core.LlGetOption(LlOption.NoAutoPropertyCorrection);
			Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, 1);

			// Default is set to "False" before the explicit values are written, and only where the
			// element has that property. Plain font elements such as Settings.DefaultFont may lack
			// it.
			if (PropertyExists("Default"))
			{
				SetProperty("Default", "False");
			}

			// Boolean font flags are stored as the literal strings "True" and "False".
			Bold = newFont.Bold ? "True" : "False";
			Italic = newFont.Italic ? "True" : "False";
			Strikeout = newFont.Strikeout ? "True" : "False";
			Underline = newFont.Underline ? "True" : "False";
			// GdiCharSet is a byte, so it is stored as its decimal text; 0 becomes "0".
			GdiCharSet = newFont.GdiCharSet.ToString();
			// The family name is wrapped in double quotes, so Arial is stored as "\"Arial\"".
			FaceName = "\"" + newFont.FontFamily.Name + "\"";
			// The size is taken in points regardless of the Font's own unit. A 12 px font at 96
			// dpi is stored as "9".
			Size = newFont.SizeInPoints.ToString(System.Globalization.CultureInfo.InvariantCulture);

			// The saved option value is restored, so this method leaves the correction setting as
			// it found it.
			Parent.Core.LlSetOption(LlOption.NoAutoPropertyCorrection, currentValue);
		}
		#region Properties


		/// <summary>
		/// Gets/Sets whether the text is printed in boldface.
		/// </summary>
		public string Bold
		{
			get { return GetProperty("Bold"); }
			set { SetProperty("Bold", value); }
		}


		/// <summary>
		/// Gets/Sets the color of the text.
		/// </summary>
		public string Color
		{
			get { return GetProperty("Color"); }
			set { SetProperty("Color", value); }
		}


		/// <summary>
		///  Gets/Sets the name of the font.
		/// </summary>
		public string FaceName
		{
			get { return GetProperty("FaceName"); }
			set { SetProperty("FaceName", value); }
		}


		/// <summary>
		///  Gets/Sets the charset used for displaying the text.
		/// </summary>
		public string GdiCharSet
		{
			get { return GetProperty("GdiCharSet"); }
			set { SetProperty("GdiCharSet", value); }
		}


		/// <summary>
		/// Gets/Sets whether the text is printed in italics.
		/// </summary>
		public string Italic
		{
			get { return GetProperty("Italic"); }
			set { SetProperty("Italic", value); }
		}


		/// <summary>
		/// Gets/Sets the point size of the font.
		/// </summary>
		public string Size
		{
			get { return GetProperty("Size"); }
			set { SetProperty("Size", value); }
		}


		/// <summary>
		///  Gets/Sets whether the text is printed with a strikeout.
		/// </summary>
		public string Strikeout
		{
			// The stored property name is spelled "StrikeOut", with a capital O.
			get { return GetProperty("StrikeOut"); }
			set { SetProperty("StrikeOut", value); }
		}


		/// <summary>
		/// Gets/Sets whether the text is printed with an underline.
		/// </summary>
		public string Underline
		{
			get { return GetProperty("Underline"); }
			set { SetProperty("Underline", value); }
		}


		/// <summary>
		///  Gets/Sets the width of the font (usually not displayed in the LL Designer's GUI).
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}

		#endregion
	}


	/// <summary>
	/// Represents a Font element on an extended level, containing the Default property.
	/// </summary>
	public class PropertyFontExt : PropertyFont
	{
		/// <summary>
		/// Adds Default to a font. This is the property SetFont clears when it exists.
		/// </summary>
		internal PropertyFontExt(DomItem item) : base(item) { }

		/// <summary>
		/// Gets/Sets the Default property of the Font element.
		/// </summary>
		public string Default
		{
			get { return GetProperty("Default"); }
			set { SetProperty("Default", value); }
		}
	}
	

	/// <summary>
	/// Represents the RulerGuides element that is a child element to a Grid object. Contains the Horizontal and Vertical collections.
	/// </summary>
	public class PropertyRulerGuides : DomItem
	{
		internal PropertyRulerGuides(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// The horizontal collection of the RulerGuides collection.
		/// </summary>
		public CollectionRulerGuides Horizontal
		{
			get
			{
				// Each read builds and initializes a new collection. Keep a reference to it rather
				// than reading the property repeatedly, or the list is rebuilt every time.
				CollectionRulerGuides c = new CollectionRulerGuides(GetObject("Horizontal", true));
				c.InitializeList();
				return c;
			}
		}


		/// <summary>
		/// The vertical collection of the RulerGuides collection.
		/// </summary>
		public CollectionRulerGuides Vertical
		{
			get
			{
				// Like Horizontal, each read returns a freshly initialized collection.
				CollectionRulerGuides c = new CollectionRulerGuides(GetObject("Vertical", true));
				c.InitializeList();
				return c;
			}
		}
	}
	/// <summary>
	/// Represents the FileInfo element that is a child element to a DrawingContents object, which again is contained the DrawingFile element, which is contained in the Drawing element.
	/// </summary>
	public class PropertyDrawingFileInfo : DomItem
	{
		internal PropertyDrawingFileInfo(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets whether the name of the file ia a relative path.
		/// </summary>
		public string FileNameIsRelative
		{
			get
			{
				// FileNameIsRelative and FileName may be absent. Reads then give an empty string
				// and writes are ignored.
				try
				{
					return GetProperty("FileNameIsRelative");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("FileNameIsRelative", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets the name of the file and its contents.
		/// </summary>
		public string FileName
		{
			get
			{
				try
				{
					return GetProperty("FileName");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("FileName", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}
	}


	/// <summary>
	/// Represents the DrawingContents element that is a child element to a DrawingFile object, which again is contained the Drawing element.
	/// </summary>
	public class PropertyDrawingContents : DomItem
	{
		internal PropertyDrawingContents(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets whether or not the file was embedded.
		/// </summary>
		public string Embedded
		{
			get
			{
				// Embedded and EmbeddedContents may be absent. Reads then give an empty string and
				// writes are ignored.
				try
				{
					return GetProperty("Embedded");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Embedded", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets the contents of an embedded file in base64 code.
		/// </summary>
		public string EmbeddedContents
		{
			get
			{
				try
				{
					return GetProperty("EmbeddedContents");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("EmbeddedContents", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets a display mode expression to select one of the Drawings files in the collection.
		/// </summary>
		public string Mode
		{
			get { return GetProperty("Mode"); }
			set { SetProperty("Mode", value); }
		}


		/// <summary>
		/// Gets/Sets an expression that evaluates to a file name or the contents to the drawing file.
		/// </summary>
		public string Formula
		{
			get { return GetProperty("Formula"); }
			set { SetProperty("Formula", value); }
		}


		/// <summary>
		/// Gets/Sets the name of the drawing file.
		/// </summary>
		public string Variable
		{
			get { return GetProperty("Variable"); }
			set { SetProperty("Variable", value); }
		}


		/// <summary>
		/// Gets an object that encapsulates the FileInfo property in the DrawingContents element.
		/// </summary>
		public PropertyDrawingFileInfo FileInfo
		{
			get { return new PropertyDrawingFileInfo(GetObject("FileInfo", true)); }
		}
		

		/// <summary>
		/// Gets the Display element in the DrawingContents element.
		/// </summary>
		public PropertyDisplay Display
		{
			get { return new PropertyDisplay(GetObject("Display", true)); }
		}
	}


	/// <summary>
	/// Represents the RtfSource element that is a child element to RtfText objects.
	/// </summary>
	public class PropertyRtfSource : DomItem
	{
		internal PropertyRtfSource(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets whether the source is a variable.
		/// </summary>
		public string IsVariable
		{
			get { return GetProperty("IsVariable"); }
			set { SetProperty("IsVariable", value); }
		}


		/// <summary>
		/// Gets/Sets an expression that evaluates to some text.
		/// </summary>
		public string Text
		{
			get { return GetProperty("Text"); }
			set { SetProperty("Text", value); }
		}
	}


	/// <summary>
	/// Represents the ParagraphWrapping element that is a child element of the Paragraph object.
	/// </summary>
	public class PropertyParagraphWrapping : DomItem
	{
		internal PropertyParagraphWrapping(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets whether lines should be printed in other texts or labels for text overflow.
		/// </summary>
		public string Line
		{
			get { return GetProperty("Line"); }
			set { SetProperty("Line", value); }
		}


		/// <summary>
		/// Gets/Sets whether lines should be printed in other texts or complete labels for text overflow.
		/// </summary>
		public string Page
		{
			get { return GetProperty("Page"); }
			set { SetProperty("Page", value); }
		}


		/// <summary>
		/// Gets/Sets the position that is used when breaking a sentence after a specific character when overflowing.
		/// </summary>
		public string Force
		{
			get { return GetProperty("Force"); }
			set { SetProperty("Force", value); }
		}
	}


	/// <summary>
	/// Represents the FixedBarOptions element that is a child property to Barcode objects using the PropertyFillingWithBarcode interface.
	/// </summary>
	public class PropertyFixedBarOptions : DomItem
	{
		 internal PropertyFixedBarOptions(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the barcode width factor.
		/// </summary>
		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}


		/// <summary>
		/// Gets/Sets the horizontal alignment.
		/// </summary>
		public string Alignment
		{
			get { return GetProperty("Alignment"); }
			set { SetProperty("Alignment", value); }
		}
	}

	/// <summary>
	/// An element that is a child to the PremiumAddress element.
	/// </summary>
	public class PropertyPostalData : DomItem
	{
		internal PropertyPostalData(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// A property that sets the contents for the BarcodeSource element. This can be either a constant or display formula for the postal address - or full address which will be displayed expanded.
		/// (Note that the full address can be both constant and formula).
		/// </summary>
		public string Contents
		{
			get { return GetProperty("Contents"); }
			set { SetProperty("Contents", value); }
		}

		/// <summary>
		/// Gets/Sets the premium address id.
		/// </summary>
		public string PremiumAddressId
		{
			get { return GetProperty("PremiumAddressId"); }
			set { SetProperty("PremiumAddressId", value); }
		}
	}

	/// <summary>
	/// An element that is a child to the BarcodeSource element.
	/// </summary>
	public class PropertyPremiumAdress : DomItem
	{
		internal PropertyPremiumAdress(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the customers info.
		/// </summary>
		public string CustomerInfos
		{
			get { return GetProperty("CustomerInfos"); }
			set { SetProperty("CustomerInfos", value); }
		}

		/// <summary>
		/// Gets/Sets the customers number.
		/// </summary>
		public string CustomerNo
		{
			get { return GetProperty("CustomerNo"); }
			set { SetProperty("CustomerNo", value); }
		}

		/// <summary>
		/// Gets/Sets the number of the EDS.
		/// </summary>
		public string EdsNumber
		{
			// The stored property name is "EDSNumber".
			get { return GetProperty("EDSNumber"); }
			set { SetProperty("EDSNumber", value); }
		}

		/// <summary>
		/// Gets/Sets the charge to take for one delivery.
		/// </summary>
		public string Fee
		{
			get { return GetProperty("Fee"); }
			set { SetProperty("Fee", value); }
		}

		/// <summary>
		/// Gets the element that houses the postal adress' contents.
		/// </summary>
		public PropertyPostalData PostalData
		{
			get
			{
				try
				{
					// Returns null when the premium address has no PostalData element.
					return new PropertyPostalData(GetObject("PostalData", true));
				}
				catch (LL_UnknownProperty_Exception)
				{

					return null;	
				}
			}
		}

		/// <summary>
		/// Gets/Sets the date of processing.
		/// </summary>
		public string ProcessingDate
		{
			get { return GetProperty("ProcessingDate"); }
			set { SetProperty("ProcessingDate", value); }
		}

		/// <summary>
		/// Gets/Sets the ProductKey to determine the postalservice.
		/// </summary>
		public string ProductKey
		{
			get { return GetProperty("ProductKey"); }
			set { SetProperty("ProductKey", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine1
		{
			get { return GetProperty("RecipientLine1"); }
			set { SetProperty("RecipientLine1", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine2
		{
			get { return GetProperty("RecipientLine2"); }
			set { SetProperty("RecipientLine2", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine3
		{
			get { return GetProperty("RecipientLine3"); }
			set { SetProperty("RecipientLine3", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine4
		{
			get { return GetProperty("RecipientLine4"); }
			set { SetProperty("RecipientLine4", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine5
		{
			get { return GetProperty("RecipientLine5"); }
			set { SetProperty("RecipientLine5", value); }
		}

		/// <summary>
		/// Gets/Sets the address line of the recipient.
		/// </summary>
		public string RecipientLine6
		{
			get { return GetProperty("RecipientLine6"); }
			set { SetProperty("RecipientLine6", value); }
		}

		/// <summary>
		/// Gets/Sets the Sender address.
		/// </summary>
		public string SenderAddress
		{
			get { return GetProperty("SenderAddress"); }
			set { SetProperty("SenderAddress", value); }
		}

		/// <summary>
		/// Gets/Sets the tracking number for the delivery.
		/// </summary>
		public string TrackingNumber
		{
			get { return GetProperty("TrackingNumber"); }
			set { SetProperty("TrackingNumber", value); }
		}
	}

	/// <summary>
	/// Represents the MatchDevicePixel element.
	/// </summary>
	public class PropertyMatchDevicePixel : DomItem
	{
		internal PropertyMatchDevicePixel(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets a value that determines wether to match the device pixels.
		/// </summary>
		public bool Contents
		{
			// Only the exact text "True" counts as true. Any other stored value, including "true"
			// or an empty string, reads as false.
			get { return GetProperty("Contents") == "True"; }
			set { SetProperty("Contents", value ? "True" : "False"); }
		}

		/// <summary>
		/// Determines the dot size-reduction for the grid in the preview.
		/// </summary>
		public int DotSizeReduction {
			// A null value converts to 0. Non-numeric text throws a FormatException.
			get { return Convert.ToInt32(GetProperty("DotSizeReduction")); }
			// The value is stored as decimal text, so 3 becomes "3".
			set { SetProperty("DotSizeReduction", value.ToString()); }
		}
	}
	/// <summary>
	/// Is the element that contains the source for a barcode.
	/// </summary>
	public class PropertyBarcodeSource : DomItem
	{
		internal PropertyBarcodeSource(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets an expression that evaluates to a some text.
		/// </summary>
		public string Formula
		{
			get { return GetProperty("Formula"); }
			set { SetProperty("Formula", value); }
		}

		/// <summary>
		/// Gets/Sets whether the barcode is to be generated from constant or variable data.
		/// </summary>
		public string Mode
		{
			get { return GetProperty("Mode"); }
			set { SetProperty("Mode", value); }
		}

		/// <summary>
		/// Gets/Sets a constant text.
		/// </summary>
		public string Text
		{
			get { return GetProperty("Text"); }
			set { SetProperty("Text", value); }
		}

		/// <summary>
		/// Gets/Sets the type of the barcode.
		/// </summary>
		public LlBarcodeType BarcodeType
		{
			// The stored BarcodeType is offset from the enum by LL_BARCODE (1073741824) in both directions: a
			// stored "5" reads as the enum member with value 1073741829, and writing that member
			// stores "5" again. The getter throws if the stored text is not an integer. Enum.Parse
			// accepts a numeric string even when no named member has that value.
			get { return (LlBarcodeType)(Enum.Parse(typeof(LlBarcodeType), String.Format("{0}", int.Parse(GetProperty("BarcodeType")) + LlConst.LL_BARCODE))); }
			// This reverses the getter's offset, so a value read and written back is stored
			// unchanged.
			set { SetProperty("BarcodeType", String.Format("{0}", ((int)value - LlConst.LL_BARCODE))); }
		}

		/// <summary>
		/// Gets/Sets an expression that evaluates to a database column name.
		/// </summary>
		public string Variable
		{
			get { return GetProperty("Variable"); }
			set { SetProperty("Variable", value); }
		}

		/// <summary>
		/// Gets the element that houses the premial adress' contents.
		/// </summary>
		public PropertyPremiumAdress PremiumAdress
		{
			get
			{
				try
				{
					// Returns null when the barcode source has no PremiumAdress element.
					return new PropertyPremiumAdress(GetObject("PremiumAdress", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
	}
	/// <summary>
	/// Represents the Verification element that is a child element to the input edit property.
	/// </summary>
	public class PropertyInputEditVerification : DomItem
	{
		internal PropertyInputEditVerification(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets a match pattern, that shall be used validate the input.
		/// </summary>
		public string MatchPattern
		{
			get { return GetProperty("MatchPattern"); }
			set { SetProperty("MatchPattern", value); }
		}


		/// <summary>
		/// Gets/Sets the hint, that shall be displayed when the validation failed.
		/// </summary>
		public string ValidationFailedHint
		{
			get { return GetProperty("ValidationFailedHint"); }
			set { SetProperty("ValidationFailedHint", value); }
		}
	}
	/// <summary>
	/// Represents the action of an input button.
	/// </summary>
	public class PropertyInputButtonActionBase : DomItem
	{
		/// <summary>
		/// Used by the typed action wrappers. Each passes its own action code: "0" SendTo, "1"
		/// SaveAs, "2" HttpPost, "3" Link, "4" PdfSig. Constructing one of them switches the action
		/// type of the wrapped element.
		/// </summary>
		internal PropertyInputButtonActionBase(string actionType, DomItem item) : base(item.Parent, item.Handle)
		{
			// The Action property is written only when it differs from the requested type.
			// Wrapping an action that already has that type therefore changes nothing in the
			// project.
			if (ActionType != actionType)
				ActionType = actionType;
		}
		/// <summary>
		/// Wraps the same element without touching its Action value.
		/// </summary>
		internal PropertyInputButtonActionBase(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets the type of the action.
		/// </summary>
		public string ActionType
		{
			get { return GetProperty("Action"); }
			set { SetProperty("Action", value); }
		}


		/// <summary>
		/// Gets/Sets the text of the button.
		/// </summary>
		public string Text
		{
			// Not every action element has Text. In that case the getter returns an empty string
			// and the setter discards the value.
			get { try { return GetProperty("Text"); } catch (LL_UnknownProperty_Exception) { return String.Empty; } }
			set { try { SetProperty("Text", value); } catch (LL_UnknownProperty_Exception) { } }
		}
	}

	/// <summary>
	/// Represents the NavigationButton element that is a child element to the input edit protperty.
	/// </summary>
	public class PropertyInputButtonActionSendTo : PropertyInputButtonActionBase
	{
		/// <summary>
		/// Ctor of this class. Will set the actionType to sendTo
		/// </summary>
		public PropertyInputButtonActionSendTo(PropertyInputButtonActionBase item) : base("0", item) { }

		/// <summary>
		/// Gets/Sets the SendTo format
		/// </summary>
		public string Format
		{
			// Every SendTo value is stored under a name prefixed with "SendTo".
			get { return GetProperty("SendToFormat"); }
			set { SetProperty("SendToFormat", value); }
		}

		/// <summary>
		/// Gets/Sets the SendTo BCC
		/// </summary>
		public string BCC
		{
			get { return GetProperty("SendToBCC"); }
			set { SetProperty("SendToBCC", value); }
		}

		/// <summary>
		/// Gets/Sets the SendTo Body
		/// </summary>
		public string Body
		{
			get { return GetProperty("SendToBody"); }
			set { SetProperty("SendToBody", value); }
		}

		/// <summary>
		/// Gets/Sets the SendTo CC
		/// </summary>
		public string CC
		{
			get { return GetProperty("SendToCC"); }
			set { SetProperty("SendToCC", value); }
		}

		/// <summary>
		/// Gets/Sets the Property or Value to show the dialog for the sendTo
		/// </summary>
		public string ShowDialog
		{
			get { return GetProperty("SendToShowDialog"); }
			set { SetProperty("SendToShowDialog", value); }
		}

		/// <summary>
		/// Gets/Sets the SendTo Sibject
		/// </summary>
		public string Subject
		{
			get { return GetProperty("SendToSubject"); }
			set { SetProperty("SendToSubject", value); }
		}

		/// <summary>
		/// Gets/Sets the SendTo To
		/// </summary>
		public string To
		{
			get { return GetProperty("SendToTo"); }
			set { SetProperty("SendToTo", value); }
		}
	}

	/// <summary>
	/// Represents the NavigationButton element that is a child element to the input edit protperty.
	/// </summary>
	public class PropertyInputButtonActionSaveAs : PropertyInputButtonActionBase
	{
		/// <summary>
		/// Ctor of this class. Will set the actionType to saveAs
		/// </summary>
		public PropertyInputButtonActionSaveAs(PropertyInputButtonActionBase item) :base("1", item){ }

		/// <summary>
		/// Gets/Sets the name of the file
		/// </summary>
		public string Filename
		{
			// Every SaveAs value is stored under a name prefixed with "SaveAs".
			get { return GetProperty("SaveAsFilename"); }
			set { SetProperty("SaveAsFilename", value); }
		}

		/// <summary>
		/// Gets/Sets the format of the file
		/// </summary>
		public string Format
		{
			get { return GetProperty("SaveAsFormat"); }
			set { SetProperty("SaveAsFormat", value); }
		}

		/// <summary>
		/// Gets/Sets the Property or Value to show the dialog for the saveAs
		/// </summary>
		public string ShowDialog
		{
			get { return GetProperty("SaveAsShowDialog"); }
			set { SetProperty("SaveAsShowDialog", value); }
		}
	}

	/// <summary>
	/// Represents the NavigationButton element that is a child element to the input edit protperty.
	/// </summary>
	public class PropertyInputButtonActionHttpPost : PropertyInputButtonActionBase
	{
		/// <summary>
		/// Ctor of this class. Will set the actionType to HttpPost
		/// </summary>
		public PropertyInputButtonActionHttpPost(PropertyInputButtonActionBase item): base("2", item) { }

		/// <summary>
		/// Gets/Sets the extra fields that will be posted
		/// </summary>
		public string ExtraFields
		{
			// Every HttpPost value is stored under a name prefixed with "HTTPPost".
			get { return GetProperty("HTTPPostExtraFields"); }
			set { SetProperty("HTTPPostExtraFields", value); }
		}

		/// <summary>
		/// Gets/Sets the url address where the fields will be posted to
		/// </summary>
		public string Url
		{
			get { return GetProperty("HTTPPostURL"); }
			set { SetProperty("HTTPPostURL", value); }
		}
	}

	/// <summary>
	/// Represents the NavigationButton element that is a child element to the input edit protperty.
	/// </summary>
	public class PropertyInputButtonActionLink : PropertyInputButtonActionBase
	{
		/// <summary>
		/// Ctor of this class. Will set the actionType to link
		/// </summary>
		public PropertyInputButtonActionLink(PropertyInputButtonActionBase item): base("3", item) { }

		/// <summary>
		/// Gets/Sets the url address where the link is pointing to
		/// </summary>
		public string Url
		{
			// The property name contains a dot and is passed as one name, "Link.URL".
			get { return GetProperty("Link.URL"); }
			set { SetProperty("Link.URL", value); }
		}
	}

	/// <summary>
	/// Represents the NavigationButton element that is a child element to the input edit protperty.
	/// </summary>
	public class PropertyInputButtonActionPdfSig : PropertyInputButtonActionBase
	{
		/// <summary>
		/// Ctor of this class. Will set the actionType to PDF signature
		/// </summary>
		public PropertyInputButtonActionPdfSig(PropertyInputButtonActionBase item) : base("4", item) {}
	}

	/// <summary>
	/// Represents the PropertyFixedSize element that is a child element to LL Layouts.
	/// </summary>
	public class PropertyFixedSize : DomItem
	{
		internal PropertyFixedSize(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets if the LL Designer's size of the document it to match a specific paper size.
		/// </summary>
		public string Enabled
		{
			get { return GetProperty("Enabled"); }
			set { SetProperty("Enabled", value); }
		}
		

		/// <summary>
		/// Gets/Sets how empty space is filled when printing on small pages.
		/// </summary>
		public string FillGap
		{
			get { return GetProperty("FillGap"); }
			set { SetProperty("FillGap", value); }
		}
	}


	/// <summary>
	/// Represents the PropertyFooterLinesOptions element that is a child element to the footer line collections.
	/// </summary>
	public class PropertyFooterLinesOptions : DomItem
	{
		internal PropertyFooterLinesOptions(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets if this line shall print on the current page if there is room enough.
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
	}

	/// <summary>
	/// Represents the PropertyGroupFooterLinesOptions element that is a child element to the group footer line collection.
	/// </summary>
	public class PropertyGroupFooterLinesOptions : DomItem
	{
		internal PropertyGroupFooterLinesOptions(DomItem item) : base(item.Parent,item.Handle) { }

		/// <summary>
		/// Gets/Sets if the grouping will be printed even if there is no data corresponding to the group.
		/// </summary>
		public string AlsoOnEmptyGroup
		{
			get { return GetProperty("AlsoOnEmptyGroup"); }
			set { SetProperty("AlsoOnEmptyGroup", value); }
		}


		/// <summary>
		/// Gets/Sets if this line shall print on the current page if there is room enough.
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
	}

	/// <summary>
	/// Represents the PropertyGroupHeaderLinesOptions element that is a child element to the group header line collection.
	/// </summary>
	public class PropertyGroupHeaderLinesOptions : DomItem
	{
		internal PropertyGroupHeaderLinesOptions(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets whether to never print the heading when beginning a new page and to always print the next dataline with the heading.
		/// </summary>
		public string ConcatNextDataLine
		{
			get { return GetProperty("ConcatNextDataLine"); }
			set { SetProperty("ConcatNextDataLine", value); }
		}


		/// <summary>
		/// Gets/Sets if this line shall print on the current page if there is room enough (for this and the next data line).
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
	}

	/// <summary>
	/// Represents the PropertyDataLines element that is a child element to the data line collection.
	/// </summary>
	public class PropertyDataLinesOptionsStaticTable : DomItem
	{
		internal PropertyDataLinesOptionsStaticTable(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets if this line shall print on the current page if there is room enough.
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}
	}

	/// <summary>
	/// Represents the PropertyDataLinesOptions element that is a child element to the data line collection.
	/// </summary>
	public class PropertyDataLinesOptions : DomItem
	{
		internal PropertyDataLinesOptions(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets/Sets if this line shall print on the current page if there is room enough.
		/// </summary>
		public string KeepTogether
		{
			get { return GetProperty("KeepTogether"); }
			set { SetProperty("KeepTogether", value); }
		}


		/// <summary>
		/// Gets/Sets if this and a following header information shall print on the current page if there is room enough.
		/// </summary>
		public string KeepTogetherDataLine
		{
			get 
			{
				// KeepTogether.DataLine, Suppress and ForceSumCalculation may not exist on every
				// data line element. Missing ones read as an empty string and ignore writes.
				try
				{
					return GetProperty("KeepTogether.DataLine");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("KeepTogether.DataLine", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets a display expression that can be used to hide certain data lines.
		/// </summary>
		public string Suppress
		{
			get
			{
				try
				{
					return GetProperty("Suppress");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Suppress", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}


		/// <summary>
		/// Gets/Sets whether sums are always calculated even when the data line containing the formula is suppressed
		/// </summary>
		public string ForceSumCalculation
		{
			get
			{
				try
				{
					return GetProperty("ForceSumCalculation");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return String.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("ForceSumCalculation", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Gets element that determines the ZebraPattern.
		/// </summary>
		public PropertyFillingExt ZebraPattern
		{
			get
			{
				try
				{
					// Returns null when the data line options have no ZebraPattern element.
					return new PropertyFillingExt(GetObject("ZebraPattern", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
	}

	/// <summary>
	/// Represents the PropertyDataLines element that is a child element to the data line collection.
	/// </summary>
	public class PropertyLineOptionsStaticTable : DomItem
	{
		internal PropertyLineOptionsStaticTable(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets the PropertyDataLinesOptions Element.
		/// </summary>
		public PropertyDataLinesOptionsStaticTable Data
		{
			// Returns a new wrapper on every call; nothing is cached here.
			get { return new PropertyDataLinesOptionsStaticTable(GetObject("Data", true)); }
		}
	}

	/// <summary>
	/// Represents the LineOptions element that is a child element to Line objects.
	/// </summary>
	public class PropertyLineOptions : DomItem
	{
		internal PropertyLineOptions(DomItem item) : base(item.Parent,item.Handle) { }


		/// <summary>
		/// Gets the FooterLinesOptions element.
		/// </summary>
		public PropertyFooterLinesOptions Footer
		{
			get { return new PropertyFooterLinesOptions(GetObject("Footer", true)); }
		}


		/// <summary>
		/// Gets the GroupFooterLinesOptions element.
		/// </summary>
		public PropertyGroupFooterLinesOptions GroupFooter
		{
			get { return new PropertyGroupFooterLinesOptions(GetObject("GroupFooter", true)); }
		}


		/// <summary>
		/// Gets the GroupHeaderLinesOptions element.
		/// </summary>
		public PropertyGroupHeaderLinesOptions GroupHeader
		{
			get { return new PropertyGroupHeaderLinesOptions(GetObject("GroupHeader", true)); }
		}


		/// <summary>
		/// Gets the PropertyDataLinesOptions Element.
		/// </summary>
		public PropertyDataLinesOptions Data
		{
			get { return new PropertyDataLinesOptions(GetObject("Data", true)); }
		}
	}
	/// <summary>
	/// Represents the LineOptions element that is a child element to StaticTable
	/// </summary>
	public class PropertyTableLinesStaticTable : DomItem
	{
		/// <summary>
		/// The cached Data collection stays null until the first read.
		/// </summary>
		CollectionTableLinesData dataLineCollection;

		internal PropertyTableLinesStaticTable(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Gets the Collection of Data-Areas.
		/// </summary>
		public CollectionTableLinesData Data
		{
			get
			{
				// The data line collection is created and initialized once per wrapper. Later
				// reads return the same instance, so its list is not rebuilt.
				if (dataLineCollection == null)
				{
					dataLineCollection = new CollectionTableLinesData(GetObject("Data", true));
					dataLineCollection.InitializeList();
				}
				return dataLineCollection;
			}
		}
	}
}
