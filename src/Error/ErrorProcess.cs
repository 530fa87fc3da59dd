/*
 * Adds an error record with its time, code and description to the front of an XML log in an
 * ErrorLog folder under the given path. The log is capped at 500 entries, and any failure gives
 * false instead of throwing.
 */
using System;
using System.Xml;
namespace Error
{
	public class ErrorProcess
	{
		private string errpath="";
	
		public ErrorProcess(string path)
		{
			errpath=path;
		}

		public bool Add(string Code,string Description)
		{

			try
			{
				XmlDocument dom=new XmlDocument();
				// With no resolver, DTDs or entities named in the log file are not fetched.
				dom.XmlResolver=null;
				dom.Load(errpath+@"\ErrorLog\ErrorlInfor.xml");

				//获得最外层结点的指针，命名为root
				XmlElement root=dom.DocumentElement;

				// The newest entries come first, so removing the last child drops the oldest. At
				// 500 children one is removed before the insert, which keeps the count at 500.
				if(root.ChildNodes.Count>=500)
					root.RemoveChild(root.ChildNodes[root.ChildNodes.Count-1]);

				//增加下一层节点的子节点
				XmlElement errornode=dom.CreateElement("Error");
				XmlElement childtime=dom.CreateElement("DateTime");
				childtime.InnerText=System.DateTime.Now.ToString();
				errornode.AppendChild(childtime);
				XmlElement childcode=dom.CreateElement("Code");
				childcode.InnerText=Code;
				errornode.AppendChild(childcode);
				XmlElement childdesc=dom.CreateElement("Description");
				childdesc.InnerText=Description;
				errornode.AppendChild(childdesc);

				root.InsertBefore(errornode,root.FirstChild);
				dom.Save(errpath+@"\ErrorLog\ErrorlInfor.xml");
				
				return true;
				
			}
			catch
			{
				// Any failure, such as a missing file or root element, shows only in this false
				// result.
				return false;
			}

		}
	}
}
