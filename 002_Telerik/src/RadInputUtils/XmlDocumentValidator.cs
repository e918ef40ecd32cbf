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

			System.Xml.Schema.XmlSchemaCollection Cache=new System.Xml.Schema.XmlSchemaCollection();
				
			Cache.Add("",xsdDoc);
				
			XmlTextReader tr1=new XmlTextReader(new MemoryStream(Encoding.ASCII.GetBytes(xmlDoc.OuterXml)));
				
			XmlValidatingReader vr=new System.Xml.XmlValidatingReader(tr1);
			vr.XmlResolver = null;
				
			vr.Schemas.Add(Cache);
				
			// Set the validation event handler.
			vr.ValidationEventHandler += new ValidationEventHandler(ValidationErrorHandler);
				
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
