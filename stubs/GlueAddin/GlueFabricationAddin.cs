// Plain stand-in of the Glue add-in: takes the signed request and reports each model handed to it.
using System;
using System.IO;
using System.Net.Http;

namespace BIM360GlueFabricationAddin
{
    public class GlueFabricationAddin
    {
        private HttpRequestMessage signedRequest;
        private string userName;

        public string GetAPIEndPoint()
        {
            return "127.0.0.1/";
        }

        public void SetSignRequest(HttpRequestMessage request, string loginUserName)
        {
            signedRequest = request;
            userName = loginUserName;
        }

        public void GlueIt(string modelPath)
        {
            if (signedRequest == null)
                throw new InvalidOperationException("No signed request");
            if (!File.Exists(modelPath))
                throw new FileNotFoundException("Model not found", modelPath);
            Console.WriteLine("Glue: {0} handed on by {1} to {2} {3}", Path.GetFileName(modelPath), userName, signedRequest.Method, signedRequest.RequestUri);
        }
    }
}
