/*
 * Date input whose Value is kept in ViewState and rendered under UniqueID. On postback,
 * LoadPostData stores the posted text and returns true only when it differs from the current
 * Value. RaisePostDataChangedEvent raises nothing.
 */
using System;
using System.Collections.Specialized;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Controls.Custom
{
	/// <summary>
	/// 日期输入框：Value 为 yyyy-MM-dd 形式的日期字符串，回传后保留用户输入的值。
	/// </summary>
	public class WebCalendar : WebControl, IPostBackDataHandler
	{
		public string Value
		{
			get { object v=ViewState["Value"]; return v==null ? "" : (string)v; }
			set { ViewState["Value"]=value; }
		}

		protected override void Render(HtmlTextWriter writer)
		{
			writer.AddAttribute(HtmlTextWriterAttribute.Type,"date");
			writer.AddAttribute(HtmlTextWriterAttribute.Name,UniqueID);
			writer.AddAttribute(HtmlTextWriterAttribute.Id,ClientID);
			DateTime d;
			// Parseable text is rewritten as yyyy-MM-dd for the date input. Anything else is
			// rendered as it stands.
			writer.AddAttribute(HtmlTextWriterAttribute.Value,DateTime.TryParse(Value,out d) ? d.ToString("yyyy-MM-dd") : Value);
			if(!Enabled)
				writer.AddAttribute(HtmlTextWriterAttribute.Disabled,"disabled");
			writer.RenderBeginTag(HtmlTextWriterTag.Input);
			writer.RenderEndTag();
		}

		public bool LoadPostData(string postDataKey,NameValueCollection postCollection)
		{
			string v=postCollection[postDataKey];
			if(v==null || v==Value)
				return false;
			Value=v;
			return true;
		}

		public void RaisePostDataChangedEvent()
		{
		}
	}
}
