/*
 * Presents products, their documents and a navigable diagram, and keeps background work off the
 * calling thread. LoadDataAsync fetches the product list and start diagram together, and later
 * navigation replaces CurrentDiagram. Setting SelectedProduct, directly or through
 * CurrentDiagramLinks, starts a background load of that product's documents, counted by
 * DetailLoadOperations. Opening a document either starts the existing local copy or downloads it
 * into the downloads folder. While a download runs, the document's State is Downloading and
 * DocumentDownloadStateChanged fires. Failures in these paths go to the exception handler from
 * services instead of being rethrown.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading.Tasks;
using System.Linq;
using CongaSupportDataClients;
using CongaSupportModels.Products;
using ViewModels;
using ViewModels.Services.ProductAssistant;

namespace Produktassistent.Products
{
    public class ProductsViewModel : ViewModelBase
    {
        #region Private fields
        /// <summary>
        /// Backend access; every data call through it runs inside Task.Run.
        /// </summary>
        private readonly IDataClient client;
        /// <summary>
        /// Supplies the exception handler, the localized error texts and, through Helpers, the
        /// downloads folder.
        /// </summary>
        private readonly IProductAssistantServices services;

        private IEnumerable<Product> products;
        private Product selectedProduct;
        private IEnumerable<Models.Document> productDocuments;
        private Models.Document selectedDocument;
        private Diagram currentDiagram;
        private DiagramItem currentDiagramLinks;
        private DiagramItem selectedItem;
        /// <summary>
        /// Set once by LoadDataAsync and reused by NavigateBackToStartDiagramm; it is null until
        /// that load succeeds.
        /// </summary>
        private Diagram startDiagram;

        /// <summary>
        /// Counts detail loads in flight, so overlapping loads keep IsLoadingDetails true until the
        /// last one finishes.
        /// </summary>
        private int detailLoadOperations;
        #endregion

        #region Constructors
        public ProductsViewModel(IDataClient client, IProductAssistantServices services)
        {
            this.client = client ?? throw new ArgumentNullException(nameof(client));
            this.services = services ?? throw new ArgumentNullException(nameof(services));
        }
        #endregion

        #region properties
        /// <summary>
        /// Gets or sets the list of all products.
        /// </summary>
        public IEnumerable<Product> Products 
        {
            get { return products; }
            set 
            {
                if (Equals(products, value)) return;

                products = value;
                OnPropertyChanged(nameof(Products));
            }
        }

        /// <summary>
        /// Gets or sets the selected product.
        /// </summary>
        public Product SelectedProduct 
        {
            get { return selectedProduct; }
            set
            {
                // Equals exits early, so reselecting the same product does not start another
                // detail load.
                if (Equals(selectedProduct, value)) return;

                selectedProduct = value;
                // ProductName is computed from selectedProduct, so it is raised together with the
                // selection.
                OnPropertyChanged(nameof(ProductName));
                OnPropertyChanged(nameof(SelectedProduct));

                // Fire-and-forget call; the async void method handles its own exceptions and
                // clears the documents when the value is null.
                TryLoadProductDetailsAsync();
            }
        }

        /// <summary>
        /// Gets the name of the selected product to show.
        /// </summary>
        public string ProductName => selectedProduct?.Name;

        /// <summary>
        /// Gets or sets the list of documents of the selected product.
        /// </summary>
        public IEnumerable<Models.Document> ProductDocuments 
        {
            get { return productDocuments; }
            set
            {
                if (Equals(productDocuments, value)) return;

                productDocuments = value;
                OnPropertyChanged(nameof(ProductDocuments));
            }
        }

        /// <summary>
        /// Gets or sets the selected document of the open product.
        /// </summary>
        public Models.Document SelectedDocument 
        {
            get { return selectedDocument; }
            set
            {
                if (Equals(selectedDocument, value)) return;

                selectedDocument = value;
                // Both flags are computed from selectedDocument, so bindings must be told they
                // changed with it.
                OnPropertyChanged(nameof(CanOpenSelectedDocument));
                OnPropertyChanged(nameof(CanShowDocumentInExplorer));
                OnPropertyChanged(nameof(SelectedDocument));
            }
        }

        /// <summary>
        /// Gets or sets the current diagram.
        /// </summary>
        public Diagram CurrentDiagram 
        {
            get { return currentDiagram; }
            set
            {
                if (Equals(currentDiagram, value)) return;

                currentDiagram = value;
                OnPropertyChanged(nameof(CurrentDiagram));
            }
        }

        /// <summary>
        /// Gets or sets the current linked diagram.
        /// </summary>
        public DiagramItem CurrentDiagramLinks 
        {
            get { return currentDiagramLinks; }
            set
            {
                if (Equals(currentDiagramLinks, value)) return;

                currentDiagramLinks = value;
                OnPropertyChanged(nameof(CurrentDiagramLinks));

                // A diagram item that names a product selects the product with that Id. If no
                // product matches, the selection becomes null and the document list is cleared.
                if (value?.ProductId != null)
                {
                    SelectedProduct = products.FirstOrDefault(x => x.Id == value.ProductId.Value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the currently selected diagram item.
        /// </summary>
        public DiagramItem SelectedItem 
        {
            get { return selectedItem; }
            set
            {
                if (Equals(selectedItem, value)) return;

                selectedItem = value;

                // ItemHasDiagramLinked is computed from selectedItem, so it is raised with the
                // selection.
                OnPropertyChanged(nameof(ItemHasDiagramLinked));
                OnPropertyChanged(nameof(SelectedItem));
            }
        }

        /// <summary>
        /// Gets a value indicating if the selected diagram item has a linked diagram.
        /// </summary>
        public bool ItemHasDiagramLinked => selectedItem?.NextDiagram != null;

        /// <summary>
        /// Gets a value indicating if the selected document can be opened.
        /// </summary>
        public bool CanOpenSelectedDocument => selectedDocument != null;

        /// <summary>
        /// Gets a value indicating if the selected document can be shown in Windows Explorer.
        /// </summary>
        public bool CanShowDocumentInExplorer => !string.IsNullOrWhiteSpace(selectedDocument?.LocalPath);
        #endregion

        #region Commands

        /// <summary>
        /// Loads the current diagram from the selected link diagram item.
        /// </summary>
        public async Task LoadLinkedDiagramAsync()
        {
            // Guards the .Value read below, because NextDiagram must be non-null.
            if (!ItemHasDiagramLinked) return;

            try
            {
                // The increment and the decrement in finally stay balanced even when the fetch
                // throws.
                BusyOperations++;
                CurrentDiagram = await Task.Run(() => client.Diagrams.GetDiagramById(selectedItem.NextDiagram.Value));
            }
            catch (Exception exception)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingData,
                                                                exception, nameof(LoadLinkedDiagramAsync));
            }
            finally
            {
                BusyOperations--;
            }
        }

        /// <summary>
        /// Opens the selected document.
        /// </summary>
        public async Task OpenSelectedDocumentAsync()
        {
            // A document that is already downloading is ignored, so repeated open requests cannot
            // start a second download of the same file.
            if (selectedDocument == null || selectedDocument.State == Models.DocumentStates.Downloading) return;

            // The local copy keeps this call working on one document even if the selection changes
            // during the await.
            var document = selectedDocument;

            // A recorded path whose file has since been deleted leads to a fresh download instead
            // of a failed start.
            if (string.IsNullOrWhiteSpace(document.LocalPath) || !File.Exists(document.LocalPath))
            {
                await DownloadAndOpenDocumentAsync(document);
            }
            else
            {
                Process.Start(document.LocalPath);
            }
        }

        public event EventHandler DocumentDownloadStateChanged;

        /// <summary>
        /// The event fires with the document as sender, once when State becomes Downloading and
        /// again in finally after State has settled, whether the download succeeded or failed.
        /// </summary>
        private async Task DownloadAndOpenDocumentAsync(Models.Document document)
        {
            if (string.IsNullOrWhiteSpace(document.FileName)) return;

            var documentsFolder = Helpers.GetDownloadsFolder(services);

            if (string.IsNullOrWhiteSpace(documentsFolder))
            {
                return;
            }

            try
            {
                document.State = Models.DocumentStates.Downloading;

                DocumentDownloadStateChanged?.Invoke(document, null);

                // The data is fetched before the target path is checked, so a rejected file name
                // still costs one download.
                var data = await Task.Run(() => client.Documents.GetDocumentData(document.Id));

                var path = GetPathInFolder(documentsFolder, document.FileName);
                if (path == null)
                {
                    // The throw is caught below, so the document ends up NotAvailable and the
                    // localized download error is reported.
                    throw new IOException("The file name '" + document.FileName + "' does not refer to a file inside the downloads folder.");
                }

                await CreateAndOpenLocalFile(path, data, document);
                // LocalPath was set by the helper, so the Explorer command may have become
                // available.
                OnPropertyChanged(nameof(CanShowDocumentInExplorer));
            }
            catch (Exception e)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorDownloadingFile,
                                                                e, nameof(DownloadAndOpenDocumentAsync));
                document.State = Models.DocumentStates.NotAvailable;
            }
            finally
            {
                DocumentDownloadStateChanged?.Invoke(document, null);
            }
        }

        private async Task CreateAndOpenLocalFile(string localPath, byte[] data, Models.Document document)
        {
            // With no data, nothing is written, and LocalPath and State stay as they were.
            if (data == null) return;

            // Create truncates an existing file, so no trailing bytes of an older, longer file
            // remain after the new data.
            using (var writer = new FileStream(localPath, FileMode.Create))
            {
                await writer.WriteAsync(data, 0, data.Length);
            }

            // LocalPath is set only after the write has completed, so a failed write never leaves
            // a path to a partial file.
            document.LocalPath = localPath;
            document.State = Models.DocumentStates.Available;
            Process.Start(localPath);
        }

        /// <summary>
        /// Shows the current document in Windows Explorer.
        /// </summary>
        public void ShowSelectedDocumentInExplorer()
        {
            // Requires a non-blank LocalPath. The path is quoted so that a path containing spaces
            // reaches explorer's /select switch intact, which opens the folder with the file
            // highlighted.
            if (!CanShowDocumentInExplorer) return;

            //see: http://stackoverflow.com/a/13680327
            System.Diagnostics.Process.Start("explorer.exe", "/select, \"" + selectedDocument.LocalPath + "\"");
        }


        /// <summary>
        /// Navigates back to the start diagram.
        /// </summary>
        public void NavigateBackToStartDiagramm()
        {
            try
            {
                BusyOperations++;
                // Restores the diagram that LoadDataAsync saved, and sets null if that load has
                // not succeeded.
                CurrentDiagram = startDiagram;
            }
            catch (Exception exception)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingData,
                                                                exception, nameof(NavigateBackToStartDiagramm));
            }
            finally
            {
                BusyOperations--;
            }
        }

        /// <summary>
        /// Asynchronously loads the products and the start diagram.
        /// </summary>
        public async Task LoadDataAsync()
        {
            try
            {
                BusyOperations++;
                // One background call fetches both items, so either both properties are assigned
                // or, on failure, neither is.
                var data = await Task.Run(() => GetData());
                Products = data.Item2;
                // The same diagram is kept in startDiagram so navigation can return to it later.
                CurrentDiagram = startDiagram = data.Item1;
            }
            catch (Exception exception)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingData,
                                                                exception, nameof(LoadDataAsync));
            }
            finally
            {
                BusyOperations--;
            }

        }

        private Tuple<Diagram, IEnumerable<Product>> GetData()
        {
            // Products are fetched before the start diagram; an exception from either call ends
            // GetData.
            var products = client.Products.GetCurrentProducts();
            return new Tuple<Diagram, IEnumerable<Product>>(client.Diagrams.GetStartDiagram(), products);
        }
        #endregion

        #region internal helpers
        private int DetailLoadOperations 
        {
            get { return detailLoadOperations; }
            set
            {
                // Raising notifications only on a real change keeps IsLoadingDetails notifications
                // in step with the counter.
                if (detailLoadOperations == value) return;

                detailLoadOperations = value;
                OnPropertyChanged(nameof(DetailLoadOperations));
                OnPropertyChanged(nameof(IsLoadingDetails));
            }
        }

        public bool IsLoadingDetails => detailLoadOperations > 0;

        private async void TryLoadProductDetailsAsync()
        {
            if (selectedProduct == null)
            {
                ClearDetails();
                return;
            }

            try
            {
                DetailLoadOperations++;
                // The product is captured before the await so the result can be checked against
                // the selection afterwards.
                var selected = selectedProduct;
                var documents = await Task.Run(() => GetDetails(selected.Id));

                // If the user picked another product during the load, this stale result is dropped
                // and the newer load assigns its own documents.
                if (!Equals(selected, selectedProduct)) return;

                ProductDocuments = documents;
            }
            catch (Exception exception)
            {
                services.GetExceptionHandler()?.HandleException(services.GetLocalizationService()?.ErrorLoadingData,
                                                                exception, nameof(TryLoadProductDetailsAsync));
            }
            finally
            {
                DetailLoadOperations--;
            }
        }

        /// <summary>
        /// Returns the full path of fileName inside folder, or null if the path escapes it.
        /// Example: folder C:\Downloads and fileName ..\x.txt give C:\x.txt, which lacks the prefix
        /// C:\Downloads\ and returns null. A rooted fileName such as D:\a.txt is rejected the same
        /// way.
        /// </summary>
        private static string GetPathInFolder(string folder, string fileName)
        {
            var folderPath = Path.GetFullPath(folder);
            var path = Path.GetFullPath(Path.Combine(folderPath, fileName));
            // The trailing separator stops a sibling such as C:\DownloadsOld\x.txt from passing
            // the C:\Downloads prefix test.
            var prefix = folderPath.EndsWith(Path.DirectorySeparatorChar.ToString()) ? folderPath : folderPath + Path.DirectorySeparatorChar;
            return path.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) ? path : null;
        }

        /// <summary>
        /// Shared empty array, so a cleared list is empty rather than null, and repeated clears
        /// raise no change after the first.
        /// </summary>
        private static readonly Models.Document[] EmptyDocuments = { };

        private void ClearDetails()
        {
            ProductDocuments = EmptyDocuments;
        }

        private IEnumerable<Models.Document> GetDetails(Guid productId)
        {
            var baseDocuments = client.Documents.GetProductDocuments(productId);

            var downloadsFolder = Helpers.GetDownloadsFolder(services);
            // Without an existing downloads folder, no document gets a local path, and each one is
            // marked NotAvailable.
            var hasDownloadsFolder = !string.IsNullOrWhiteSpace(downloadsFolder) && Directory.Exists(downloadsFolder);

            // Documents are sorted by Name. A document is Available with a LocalPath only when its
            // file name resolves inside the downloads folder and that file exists. ToList runs the
            // query and its File.Exists checks on the background thread instead of deferring them
            // to whoever enumerates the result.
            return baseDocuments.OrderBy(document => document.Name)
                .Select(document => new { document, localPath = hasDownloadsFolder && !string.IsNullOrWhiteSpace(document.FileName) ? GetPathInFolder(downloadsFolder, document.FileName) : null })
                .Select(e => new {e, hasLocal = !string.IsNullOrWhiteSpace(e.localPath) && File.Exists(e.localPath) })
                .Select(e => new Models.Document(e.e.document) { LocalPath = e.hasLocal ? e.e.localPath : null, State = e.hasLocal ? Models.DocumentStates.Available : Models.DocumentStates.NotAvailable })
                .ToList();
        }
        #endregion
    }
}
