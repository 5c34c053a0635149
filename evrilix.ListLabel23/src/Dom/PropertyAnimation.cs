#pragma warning disable 1591

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
    /// Retrieves and configures animation information.
	/// </summary>

	public class PropertyAnimation : DomItem
	{
        /// <summary>
        /// Shares the parent and handle of item, so this wrapper addresses the same DOM node.
        /// </summary>
        internal PropertyAnimation(DomItem item) : base(item.Parent, item.Handle) { }

        /// <summary>
        /// Returns or sets the animation type of a DataGraphic in "Video" format
        /// </summary>
		public string Animation
		{
			get
			{
				// Every string property here treats an unknown property as absent. Reading returns
				// an empty string and writing is a no-op. Trigger below is unguarded.
				try
				{
					return GetProperty("Animation");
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
					SetProperty("Animation", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

        /// <summary>
        /// Returns or sets the animation time of a DataGraphic in "Video" format
        /// </summary>
		public string AnimationTime
		{
			get
			{
				try
				{
					return GetProperty("AnimationTime");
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
                    SetProperty("AnimationTime", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
			}
		}

        /// <summary>
        /// Returns or sets the color of the animation object.
        /// </summary>
		public string Color
		{
			get
			{
				try
				{
					return GetProperty("Color");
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
					SetProperty("Color", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

        /// <summary>
        /// Specifies whether the animation should cover the full object or in-area only
        /// </summary>
		public string PartialAreaOnly
		{
			get
			{
				try
				{
					return GetProperty("PartialAreaOnly");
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
					SetProperty("PartialAreaOnly", value);
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

        /// <summary>
        /// Returns or sets the animation trigger for a DataGraphic in "Video" format.
        /// </summary>
		public PropertyAnimationTrigger Trigger
		{
			get
			{
				// Each access builds a new trigger wrapper. Errors from GetObject are not caught
				// here.
				return new PropertyAnimationTrigger(GetObject("Trigger", true));
			}
		}
	}

    /// <summary>
    /// Retrieves and configures animation trigger information.
    /// </summary>
    public class PropertyAnimationTrigger : DomItem
	{
        /// <summary>
        /// Shares the parent and handle of item. Both properties absorb unknown-property errors,
        /// like PropertyAnimation.
        /// </summary>
        internal PropertyAnimationTrigger(DomItem item) : base(item.Parent, item.Handle) { }

        /// <summary>
        /// Sets or retrieves the animation trigger for a DataGraphic in "Video" format.
        /// </summary>
        public string Trigger
		{
			get
			{
				try
				{
					return GetProperty("Trigger");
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
                    SetProperty("Trigger", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
			}
		}

        /// <summary>
        /// Sets or retrieves the animation trigger delay for a DataGraphic in "Video" format.
        /// </summary>
		public string TriggerDelay
		{
			get
			{
				try
				{
					return GetProperty("TriggerDelay");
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
                    SetProperty("TriggerDelay", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
			}
		}
	}
}
