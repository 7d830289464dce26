/*
 * JSON reply of the storage endpoint, holding the upload and final URLs.
 */
namespace Autodesk.AutoCAD.WebServices.Clients.S3 {
    public class S3StorageResponse {
        public string uploadSPDUrl { get; set; }
        public string finalSPDUrl { get; set; }
    }
}
