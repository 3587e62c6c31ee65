using System.Runtime.CompilerServices;

namespace System.Runtime.CompilerServices
{
    /// <summary>
    /// TFS Transform-generated attribute.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.AttributeUsage(global::System.AttributeTargets.All, AllowMultiple = true)]
    public class TSImportRedirectAttribute : WidgetAttributeBase
    {
        /// <summary>
        /// Gets or sets a value indicating the name module which contains the imported member.
        /// </summary>
        public string OwningModule { get; set; }

        /// <summary>
        /// Gets or sets a value indicating the name of the imported member.
        /// </summary>
        public string ImportedMember { get; set; }

        /// <summary>
        /// Initializes a new instance of the TSImportRedirectAttribute class.
        /// </summary>
        /// <param name="owningModule">Name of the owning module.</param>
        /// <param name="importedMember">Name of the imported member.</param>
        public TSImportRedirectAttribute(string owningModule, string importedMember)
        {
            // Both values are stored exactly as passed; the constructor does no null or empty
            // checks, so a consumer reading them must handle missing names itself.
            this.OwningModule = owningModule;
            // AllowMultiple is true, so one target can carry several redirects; each instance
            // pairs one module with one member and never merges them.
            this.ImportedMember = importedMember;
        }
    }

    /// <summary>
    /// TFS Transform-generated attribute.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.AttributeUsage(global::System.AttributeTargets.Field, AllowMultiple = false)]
    public class EmbeddedResourceAttribute : WidgetAttributeBase
    {
        /// <summary>
        /// Gets a value indicating the file name associated to the embedded resource.
        /// </summary>
        public string Resource { get; private set; }

        /// <summary>
        /// Initializes a new instance of the EmbeddedResourceAttribute class.
        /// </summary>
        /// <param name="resource">File name associated to the embedded resource.</param>
        public EmbeddedResourceAttribute(string resource)
        {
            // The setter is private, so the file name fixed here cannot change after construction,
            // unlike the settable properties of TSImportRedirectAttribute.
            Resource = resource;
        }
    }
}
