namespace evrilix.ListLabel23.AdhocDesign.SessionHandling
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Threading;

    using evrilix.ListLabel23.DataProviders;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.AdhocDesign.Converter;
    using evrilix.ListLabel23.AdhocDesign.Designs;

    /// <summary>
    /// Common (base) options for the ad-hoc designer session.
    /// </summary>
    public abstract class AdhocDesignerSessionOptionsBase
    {
        /// <summary>
        /// Gets or sets the <see cref="ILlLogger"/> instance that is used for internal logging purposes.
        /// </summary>
        public ILlLogger Logger { get; set; }

        /// <summary>
        /// Gets or sets the data source (data list).
        /// </summary>
        public IDataProvider DataSource { get; set; }

        /// <summary>
        /// Gets or sets the default title for new projects.
        /// </summary>
        public string DefaultProjectTitle { get; set; }

        /// <summary>
        /// Gets or sets the type of the default project.
        /// </summary>
        public AdhocProjectType DefaultProjectType { get; set; }

        /// <summary>
        /// Gets or sets the licensing info.
        /// </summary>
        /// <remarks>
        /// The licensing info is used for new <see cref="ListLabel"/> instances.
        /// </remarks>
        public string LicensingInfo { get; set; }

        /// <summary>
        /// Gets or sets the title of the designer.
        /// </summary>
        public string DesignerTitle { get; set; }

        /// <summary>
        /// Gets or sets the design provider.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public IAdhocDesignProvider DesignProvider { private get; set; }

        /// <summary>
        /// Gets or sets the session owner.  
        /// </summary>
        /// <value>
        /// The session owner.
        /// </value>
        /// <remarks>
        /// The owner property is used in the <see cref="AdhocDesignerSessionBase.CheckAccessFor(System.Security.Principal.IPrincipal)"/> method.
        /// </remarks>
        public string Owner { get; set; }

        /// <summary>
        /// Gets or sets the language for the Ad-hoc interface.
        /// </summary>
        /// <value>
        /// The language for the Ad-hoc interface. If not set, defaults to the current thread's culture.
        /// </value>
        public CultureInfo Language { get; set; }

        /// <summary>
        /// Gets the localization dictionary in which custom UI strings can optionally be defined.
        /// </summary>
        /// <value>
        /// The localization dictionary in which custom UI strings can optionally be defined.
        /// </value>
        public ILocalizationDictionary Translations { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="AdhocDesignerSessionOptionsBase"/> class.
        /// </summary>
        public AdhocDesignerSessionOptionsBase()
        {
            // Unknown is the marker that ValidateCustomOptions rejects, so callers must set a real
            // type.
            DefaultProjectType = AdhocProjectType.Unknown;
            // The culture is captured when the options are built, not when the session later uses
            // them.
            Language = Thread.CurrentThread.CurrentCulture;
            // Every options instance gets its own empty dictionary, so custom translations are
            // never shared between sessions.
            Translations = new SerializableLocalizationDictionary();
        }

        /// <summary>
        /// Gets the design provider.
        /// </summary>
        /// <returns>the instance from the <see cref="DesignProvider"/> property or the default instance, if unset.</returns>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public IAdhocDesignProvider GetDesignProvider()
        {
            // The setter-only property is read here, so callers always get a provider, even when
            // none was set.
            return DesignProvider ?? DefaultAdhocDesignProvider.GetStaticInstance();
        }

        /// <summary>
        /// Validates the options.
        /// </summary>
        /// <exception cref="ArgumentException">if any of the options/properties are invalid.</exception>
        internal void Validate()
        {
            // Called by the session constructor, so invalid options stop a session before it is
            // created.
            this.ValidateCustomOptions();
        }

        /// <summary>
        /// Validates any custom options.
        /// </summary>
        /// <exception cref="ArgumentException">if any of the options/properties are invalid.</exception>
        protected virtual void ValidateCustomOptions()
        {
            // Derived options that override this should call the base method, or these three
            // checks are skipped.
            if (String.IsNullOrEmpty(this.DesignerTitle))
            {
                throw new ArgumentException("DesignerTitle must be specified in the session options.");
            }

            if (DataSource == null)
            {
                throw new ArgumentException("DataSource must be specified in the session options.");
            }

            // DefaultProjectType is used whenever a new project or an empty item is created, so
            // Unknown would only fail later at project creation.
            if (DefaultProjectType == AdhocProjectType.Unknown)
            {
                throw new ArgumentException("DefaultProjectType must be specified in the session options.");
            }
        }
    }
}
