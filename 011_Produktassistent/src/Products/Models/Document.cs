using System;
using CongaSupportModels.Products;
using ViewModels;

namespace Produktassistent.Products.Models
{
    /// <summary>
    /// Represents a document.
    /// </summary>
    public class Document
    {
        /// <summary>
        /// Gets or sets the unique identifier.
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the identifier of the product.
        /// </summary>
        public Guid ProductId { get; set; }
            
        /// <summary>
        /// Gets or sets the name of the document.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the file name of the document.
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Gets or sets the file type icon.
        /// </summary>
        public byte[] TypeIcon { get; set; }
            
        /// <summary>
        /// Gets or sets the save state.
        /// </summary>
        public DocumentStates State { get; set; }

        /// <summary>
        /// Full path of the downloaded copy inside the downloads folder, or null when no local copy
        /// is known.
        /// </summary>
        public string LocalPath { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Document"/> class.
        /// </summary>
        public Document()
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Document"/> class.
        /// </summary>
        /// <param name="baseDocument">The base document.</param>
        public Document(CongaSupportModels.Products.Document baseDocument)
        {
            Id = baseDocument.Id;
            ProductId = baseDocument.ProductId;
            Name = baseDocument.Name;
            FileName = baseDocument.FileName;
            TypeIcon = baseDocument.TypeIcon;
        }
    }
}
