using System.Collections.Generic;
using PelbeZo.Client;
using RestSharp;

namespace PelbeZo.Api
{
    /// <summary>
    /// Upload of the ERP's invoices
    /// </summary>
    public class UploadApi
    {
        private readonly ApiClient apiClient;

        public UploadApi(string basePath)
        {
            Configuration = new Configuration(basePath);
            apiClient = new ApiClient(Configuration);
        }

        public Configuration Configuration { get; private set; }

        /// <summary>
        /// POST upload/invoice/{order_id} (multipart/form-data): the invoice PDF for lines of the order
        /// </summary>
        /// <param name="orderId">order the invoice belongs to</param>
        /// <param name="invoiceNumber">the ERP's invoice number</param>
        /// <param name="lineIds">lines the invoice covers (sent comma-separated)</param>
        /// <param name="invoice">path of the invoice PDF</param>
        public ApiResponse<object> UploadInvoiceOrderIdPostWithHttpInfo(long? orderId, string invoiceNumber, List<long> lineIds, string invoice)
        {
            var request = apiClient.NewRequest(Method.POST, "upload/invoice/" + orderId);
            request.AlwaysMultipartFormData = true;
            string lines = string.Join(",", lineIds);
            request.AddParameter("invoice_number", invoiceNumber);
            request.AddParameter("line_ids", lines);
            request.AddFile("invoice", invoice, "application/pdf");
            return apiClient.Execute<object>(request, "invoice_number=" + invoiceNumber + " line_ids=" + lines + " invoice=" + invoice);
        }
    }
}
