/*
 * Holds the viewer's window position and size, column widths, display state, option, instance
 * folder and sort column, and moves them to and from an XML settings document. Initialise sets
 * defaults, ParseTags overwrites each field whose element appears under
 * ViewerSettingsDoc/ViewerSettings, and SaveXML rebuilds that document from the fields and writes
 * it to a given file. The element names SaveXML writes match those ParseTags reads, so a saved
 * file loads back into the same fields.
 */
using System;
using Microsoft.VisualBasic;
using System.Xml;
namespace cViewCLASS
{
	public class clsViewer : clsCViewDoc
	{
		public long lTop;
		public long lLeft;
		public long lWidth;
		public long lHeight;
		public long lCol0;
		public long lCol1;
		public long lCol2;
		public long lCol3;
		public long lCol4;
		public long lCol5;
		public long lColDate;
		public long lColDesc;
		public long lColFile;
		public long lColDest;
		public long lColRun;
		public string sState;
		public string sOption;
		public string InstanceFolder;
		public string SortCol;
		
		public clsViewer()
		{
		}
		
		/// <summary>
		/// Only some fields get defaults here; lCol1 to lCol5 and the named column widths stay at
		/// zero until ParseTags sets them. InstanceFolder is built from whatever xmlDir holds when
		/// this runs.
		/// </summary>
		public void Initialise()
		{
			lTop = 840;
			lLeft = 3210;
			lWidth = 5370;
			lHeight = 2520;
			sState = "Normal";
			sOption = "Folder";
			SortCol = "";
			lCol0 = 3000;
			InstanceFolder = xmlDir + "\\Instance";
		}
		
		public void ParseTags()
		{
			XmlNode xmlMain = xmlDoc.SelectSingleNode("ViewerSettingsDoc/ViewerSettings");
			// Without a ViewerSettings element every field keeps its current value.
			if (xmlMain == null)
			{
				return;
			}
			foreach (XmlNode tempNode in xmlMain.ChildNodes)
			{
				// Each child name is wrapped in angle brackets before comparison; elements that
				// match no branch are ignored.
				string sTag = "<" + tempNode.Name + ">";
				
				if (sTag == "<Viewer-State>")
				{
					
					sState = tempNode.InnerText;
				}
				else if (sTag == "<Viewer-Top>")
				{
					
					// Convert.ToInt64 throws FormatException on empty or non-numeric text, so one
					// bad value stops parsing and the elements after it are left unread.
					lTop = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Left>")
				{
					
					lLeft = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Width>")
				{
					
					lWidth = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Height>")
				{
					
					lHeight = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col>")
				{
					
					// The Viewer-Col element feeds lCol0, the unnumbered first column.
					lCol0 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col1>")
				{
					
					lCol1 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col2>")
				{
					
					lCol2 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col3>")
				{
					
					lCol3 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col4>")
				{
					
					lCol4 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Col5>")
				{
					
					lCol5 = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-ColDate>")
				{
					
					lColDate = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-ColDesc>")
				{
					
					lColDesc = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-ColFile>")
				{
					
					lColFile = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-ColDest>")
				{
					
					lColDest = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-ColRun>")
				{
					
					lColRun = Convert.ToInt64(tempNode.InnerText);
				}
				else if (sTag == "<Viewer-Option>")
				{
					
					sOption = tempNode.InnerText;
				}
				else if (sTag == "<InstanceFolder>")
				{
					
					// An empty InstanceFolder element keeps the existing value, for example the
					// xmlDir-based default from Initialise.
					if (tempNode.InnerText != "")
					{
						InstanceFolder = tempNode.InnerText;
					}
				}
				else if (sTag == "<SortCol>")
				{
					
					SortCol = tempNode.InnerText;
				}
			}
		}
		
		public void SaveXML(string sFile)
		{
			Clear(sFile, "ViewerSettingsDoc");
			XmlNode xmlNode = xmlDoc.SelectSingleNode("ViewerSettingsDoc");
			XmlNode xmlParentNode = AddXMLElement(ref xmlDoc, ref xmlNode, "ViewerSettings", "");
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-State", sState);
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Option", sOption);
			// Numbers are stored as plain decimal text, the form Convert.ToInt64 reads back in
			// ParseTags.
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Top", Convert.ToString(lTop));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Left", Convert.ToString(lLeft));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Width", Convert.ToString(lWidth));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Height", Convert.ToString(lHeight));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col", Convert.ToString(lCol0));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col1", Convert.ToString(lCol1));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col2", Convert.ToString(lCol2));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col3", Convert.ToString(lCol3));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col4", Convert.ToString(lCol4));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-Col5", Convert.ToString(lCol5));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-ColDate", Convert.ToString(lColDate));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-ColDesc", Convert.ToString(lColDesc));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-ColFile", Convert.ToString(lColFile));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-ColDest", Convert.ToString(lColDest));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "Viewer-ColRun", Convert.ToString(lColRun));
			AddXMLElement(ref xmlDoc, ref xmlParentNode, "InstanceFolder", InstanceFolder);
			// An empty SortCol produces no element, so on the next load ParseTags leaves SortCol
			// at whatever it held before, such as the empty string from Initialise.
			if (SortCol != "")
			{
				AddXMLElement(ref xmlDoc, ref xmlParentNode, "SortCol", SortCol);
			}
			SaveFile(sFile);
		}
	}
}
