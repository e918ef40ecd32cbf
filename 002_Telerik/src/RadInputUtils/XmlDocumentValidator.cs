/*
 * Validates an already loaded XmlDocument against an XSD and records the outcome; Licensing
 * inherits this class to check license files. ValidateDocument clears the previous message, then
 * reads the document's serialized XML through a schema-validating reader, and the event handler
 * stores each error message. The document counts as valid only when no message was stored. Because
 * each error overwrites the last, only the final error message is kept.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Schema;

namespace Telerik.RadInputUtils
{
	internal class XmlDocumentValidator
	{
		protected string validationMessage = string.Empty;

		internal XmlDocumentValidator()
		{
		}
		
		internal bool ValidateDocument(System.Xml.XmlDocument xmlDoc,System.Xml.XmlTextReader xsdDoc)
		{  

			ClearValidationResult();

			// XmlReaderSettings validates on every runtime; Mono's XmlValidatingReader finds no schema in a collection.
			XmlReaderSettings settings = new XmlReaderSettings();
			settings.ValidationType = ValidationType.Schema;
			// A null resolver keeps validation from fetching external resources.
			settings.XmlResolver = null;
			settings.Schemas.Add("", xsdDoc);
			
			// Set the validation event handler.
			settings.ValidationEventHandler += new ValidationEventHandler(ValidationErrorHandler);
			
			// The document is serialized and parsed again because validation happens while
			// reading. ASCII encoding turns any non-ASCII character into '?' before validation.
			XmlTextReader tr1=new XmlTextReader(new MemoryStream(Encoding.ASCII.GetBytes(xmlDoc.OuterXml)));
			
			XmlReader vr=XmlReader.Create(tr1, settings);
				
			// Read the file.
			while (vr.Read()){}
				
			vr.Close();
				
			return !LastValidationFailed;
				
		}
		public string LastValidationMessage
		{
			get{ return validationMessage;}
		}
		
		public bool LastValidationFailed
		{
			// Failure is judged only by whether a message was stored, so the caller must read this
			// after ValidateDocument has run.
			get{ return validationMessage != string.Empty;}
		}
		
		private void ValidationErrorHandler(Object sender, ValidationEventArgs args)
		{
			validationMessage = args.Message;
		}
		
		private void ClearValidationResult()
		{
			validationMessage = string.Empty;
		}
	}
}
