using System.Collections.Specialized;
using System.ComponentModel;
using System.Web.UI;
using Telerik.RadInputUtils;

namespace Telerik.WebControls
{
	/// <summary>
	/// Base of the masked inputs: a text box whose text is spread over mask parts, a hidden field
	/// for the client script, and the client object that drives them.
	/// </summary>
	public abstract class RadMaskedInputControl : RadControl, IPostBackDataHandler
	{
		internal MaskPartCollection _maskParts = new MaskPartCollection();
		internal MaskPartCollection _displayMaskParts = new MaskPartCollection();

		/// <summary>
		/// Gets or sets the text, without literals or prompt characters.
		/// </summary>
		[Category("Behavior"), DefaultValue("")]
		public virtual string Text
		{
			get { return _maskParts.GetText(false, null); }
			set
			{
				_maskParts.SetText(value, PromptChar);
				ViewState["Text"] = value;
			}
		}

		/// <summary>
		/// Gets or sets the message that the client shows while the input is empty.
		/// </summary>
		[Category("Behavior"), DefaultValue("")]
		public virtual string EmptyMessage
		{
			get { return (string)ViewState["EmptyMessage"] ?? string.Empty; }
			set { ViewState["EmptyMessage"] = value; }
		}

		/// <summary>
		/// Gets or sets the character shown in each empty position of the mask.
		/// </summary>
		[Category("Behavior"), DefaultValue("_")]
		public virtual string PromptChar
		{
			get { return (string)ViewState["PromptChar"] ?? "_"; }
			set { ViewState["PromptChar"] = value; }
		}

		/// <summary>
		/// Gets or sets whether an enumeration part may be left empty on the client.
		/// </summary>
		[Category("Behavior"), DefaultValue(false)]
		public bool AllowEmptyEnumerations
		{
			get { return ViewState["AllowEmptyEnumerations"] != null && (bool)ViewState["AllowEmptyEnumerations"]; }
			set { ViewState["AllowEmptyEnumerations"] = value; }
		}

		protected string TextWithLiterals
		{
			get { return _maskParts.GetText(true, null); }
		}

		protected string TextWithPrompt
		{
			get { return _maskParts.GetText(false, PromptChar); }
		}

		protected string TextWithPromptAndLiterals
		{
			get { return _maskParts.GetText(true, PromptChar); }
		}

		/// <summary>
		/// The skin that the client object is created with. The controls ship no skins.
		/// </summary>
		internal string RuntimeSkin
		{
			get { return string.Empty; }
		}

		/// <summary>
		/// The value that the hidden field holds when the control is rendered.
		/// </summary>
		protected virtual string InitialHiddenFieldValue
		{
			get { return Text; }
		}

		protected override string[] JavaScriptFiles
		{
			get { return new string[] { "RadInput.js" }; }
		}

		internal abstract void InitializeClientObject(ClientObjectRenderer renderer);

		internal abstract void CreateClientObject(HtmlTextWriter writer);

		/// <summary>
		/// Takes the posted text; returns whether the text changed.
		/// </summary>
		internal virtual bool LoadFromPostValue(string postValue, string hiddenPostValue)
		{
			string oldText = Text;
			Text = postValue;
			return Text != oldText;
		}

		protected override void LoadViewState(object savedState)
		{
			base.LoadViewState(savedState);
			if (ViewState["Text"] != null)
				_maskParts.SetText((string)ViewState["Text"], PromptChar);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			string message;
			if (!CheckWorkingConditions(out message))
			{
				writer.Write(message);
				return;
			}

			AddAttributesToRender(writer);
			writer.AddAttribute(HtmlTextWriterAttribute.Type, "text");
			writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Value, TextWithPromptAndLiterals);
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();

			writer.AddAttribute(HtmlTextWriterAttribute.Type, "hidden");
			writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID + "_Value");
			writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID + "_Value");
			writer.AddAttribute(HtmlTextWriterAttribute.Value, InitialHiddenFieldValue);
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();

			RenderScriptFiles(writer);
			writer.WriteBeginTag("script");
			writer.WriteAttribute("type", "text/javascript");
			writer.Write(">");
			CreateClientObject(writer);
			ClientObjectRenderer renderer = new ClientObjectRenderer(writer, ClientID);
			renderer.StringProperty("PromptChar", PromptChar, "_");
			renderer.StringProperty("EmptyMessage", EmptyMessage, string.Empty);
			InitializeClientObject(renderer);
			writer.WriteEndTag("script");

			writer.Write(message);
		}

		bool IPostBackDataHandler.LoadPostData(string postDataKey, NameValueCollection postCollection)
		{
			return LoadFromPostValue(postCollection[postDataKey], postCollection[postDataKey + "_Value"]);
		}

		void IPostBackDataHandler.RaisePostDataChangedEvent()
		{
		}
	}
}
