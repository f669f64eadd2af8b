/*
 * Keeps a list of recently opened files in an XML history document, one HistoryEntry element per
 * file holding a Viewer-History file name and a Viewer-HistoryDate timestamp. Add either refreshes
 * the timestamp of a matching entry or appends a new entry, then saves to xmlFile. Count caches
 * the HistoryEntry list, and ScanHistoryNode copies one cached entry into the public HistoryEntry,
 * HistoryEntryDate and HistoryIndex fields, so Count must run before scanning.
 */
using System;
using StaticChelsea = Elletra.StaticElletra;
using Microsoft.VisualBasic;
using System.Xml;
namespace cViewCLASS
{
	public class clsHistory : clsCViewDoc
	{
		/// <summary>
		/// Filled only by Count, so ScanHistoryNode works on a missing or stale list if Count was
		/// not called after the document last changed.
		/// </summary>
		XmlNodeList xmlHistoryList;
		string[] sHistory;
		DateTime[] dtHistory;
		
		// instance variables for current history entry
		public string HistoryEntry;
		public DateTime HistoryEntryDate;
		public int HistoryIndex;
		
		public clsHistory()
		{
			sHistory = new string[11];
			dtHistory = new DateTime[11];
		}
		
		public void Add(string FileName)
		{
			XmlNode parentNode;
			XmlNode xmlNode;
			XmlNode xmlRoot = xmlDoc.SelectSingleNode("ViewerHistoryDoc");
			XmlNodeList xmlNodeList = xmlDoc.GetElementsByTagName("Viewer-History");
			
			if (xmlNodeList==null)
			{
				ClearXML("ViewerHistoryDoc");
				xmlRoot = xmlDoc.SelectSingleNode("ViewerHistoryDoc");
			}
			foreach (XmlNode historyNode in xmlNodeList)
			{
				// A match only refreshes the date and saves, so reopening a file does not add a
				// second entry for it.
				if (historyNode.InnerText == FileName)
				{
					// Entry found - update date and return
					xmlNode = StaticChelsea.SearchForNode(historyNode.ParentNode, "Viewer-HistoryDate");
					xmlNode.InnerText = DateAndTime.Now.ToString("dd-MMMM-yyyy HH:mm");
					SaveFile(xmlFile);
					return;
				}
			}
			if (xmlRoot==null)
			{
				ClearXML("ViewerHistoryDoc");
				xmlRoot = xmlDoc.SelectSingleNode("ViewerHistoryDoc");
			}
			parentNode = AddXMLElement(ref xmlDoc, ref xmlRoot, "HistoryEntry", "");
			AddXMLElement(ref xmlDoc, ref parentNode, "Viewer-History", FileName);
			AddXMLElement(ref xmlDoc, ref parentNode, "Viewer-HistoryDate", DateAndTime.Now.ToString("dd-MMMM-yyyy HH:mm"));
			SaveFile(xmlFile);
		}
		
		public int Count()
		{
			xmlHistoryList = xmlDoc.GetElementsByTagName("HistoryEntry");
			if (xmlHistoryList == null)
			{
				return 0;
			}
			return xmlHistoryList.Count;
		}
		
		public void ScanHistoryNode(int cIndex)
		{
			string sDate;
			// XmlNodeList returns null for an index past the end, which leaves the fields cleared
			// and HistoryIndex unchanged.
			XmlNode xmlTempNode = xmlHistoryList[cIndex];
			ClearHistoryNode();
			if (xmlTempNode == null)
			{
				return;
			}
			foreach (XmlNode tempNode in xmlTempNode.ChildNodes)
			{
				string sName = tempNode.Name;
				
				if (sName == "Viewer-History")
				{
					
					HistoryEntry = tempNode.InnerText;
				}
				else if (sName == "Viewer-HistoryDate")
				{
					
					sDate = tempNode.InnerText;
					// Date text that fails IsDate keeps the date set by ClearHistoryNode, which is
					// today.
					if (Information.IsDate(sDate))
					{
						HistoryEntryDate = Convert.ToDateTime(sDate);
					}
				}
			}
			HistoryIndex = cIndex;
		}
		
		public void ClearHistoryNode()
		{
			HistoryEntry = "";
			HistoryEntryDate = DateAndTime.Today;
		}
	}
}
