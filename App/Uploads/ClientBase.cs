/*
 * Wraps two XPathCursor instances: Navigator holds the parsed response and serves the X-prefixed
 * properties and path helpers, while SetupNavigator collects option elements written through
 * SetOption. Construction and ResetTransfer both call Reinitialize, which resets each cursor and
 * reapplies Navigator's configuration, so a reset leaves no parsed data behind. WriteResponseLog
 * reapplies that configuration and then parses a non-empty response into Navigator. The read
 * helpers move Navigator to a path, read a value, and then set the earlier path back so callers
 * keep their position.
 */
using System;

namespace App.Uploads {
  /// <exclude/>
  internal abstract partial class ClientBase: PathParser
  {
    /// <summary>
    /// Scratch buffer shared by IsXmlContent, CountNodes and GetLongSize; each assigns it before
    /// reading, so its contents between calls carry no meaning.
    /// </summary>
    TextBuilder textBuffer = new TextBuilder();
    protected internal XPathCursor SetupNavigator;
	protected internal XPathCursor Navigator;

	public ClientBase(Object config, Object owner) : base(config, owner)
	{
		SetupNavigator = new XPathCursor(config, owner);
		Navigator = new XPathCursor(config, owner);
		// Must follow both cursor assignments, since Reinitialize resets and configures both of
		// them.
		Reinitialize();
	}
	protected internal void Reinitialize()
	{
		InitializeDocument();
		ConfigureOptions();
		textBuffer.Clear();
	}
	public EntryList GetNodeSet()
	{
		return Navigator.GetChildren();
	}

	public int GetChildCount()
	{
		return Navigator.GetChildCount();
	}

	public string GetName()
	{
		return Navigator.GetName();
	}

	public string GetParentPath()
	{
		return Navigator.GetParentPath();
	}

	public string GetXPath()
	{
		return Navigator.GetXPath();
	}

	public void SetPath(string path)
	{
		Navigator.SetXPath(path);
	}

	public string GetSubTree()
	{
		return Navigator.GetSubTree();
	}

	public string GetText()
	{
		return Navigator.GetText();
	}

	public override void ResetTransfer()
	{
		base.ResetTransfer();
		Reinitialize();
	}

	/// <summary>
	/// Each X property is served only on the IsQuery() branch. Only XPath also accepts a value, which
	/// moves Navigator. Other names go to the base class.
	/// </summary>
	protected internal override string GetAttributeValue(ConfigProperty property)
	{
		int index;

		// ChildCount property
		if (property.IsNamed("XChildCount"))
		{
			if (property.IsQuery())
			{
				return "" + GetChildCount();
			}
		}
		// ChildName property
		else if (property.IsNamed("XChildName"))
		{
			if (property.IsQuery())
			{
				index = property.GetIndex();
				// The index must lie in 0 to count minus one; with 3 children, index 3 fails this
				// check and the method falls through to return an empty string.
				if (index >= 0 && index < GetChildCount())
				{
					return ((NodeItem)GetNodeSet().ItemAt(index)).GetName();
				}
			}
		}
		// ChildXText property
		else if (property.IsNamed("XChildXText"))
		{
			if (property.IsQuery())
			{
				index = property.GetIndex();
				if (index >= 0 && index < GetChildCount())
				{
					return ((NodeItem)GetNodeSet().ItemAt(index)).GetText();
				}
			}
		}
		// Element property
		else if (property.IsNamed("XElement"))
		{
			if (property.IsQuery())
			{
				return GetName();
			}
		}
		// Parent property
		else if (property.IsNamed("XParent"))
		{
			if (property.IsQuery())
			{
				return GetParentPath();
			}
		}
		// Path property
		else if (property.IsNamed("XPath"))
		{
			if (property.IsQuery())
			{
				return GetXPath();
			}
			else
			{
				// Setting XPath moves Navigator and produces no value, so the method ends by
				// returning the empty string.
				SetPath(property.GetValue());
			}
		}
		// Subtree property
		else if (property.IsNamed("XSubTree"))
		{
			if (property.IsQuery())
			{
				return GetSubTree();
			}
		}
		// Text property
		else if (property.IsNamed("XText"))
		{
			if (property.IsQuery())
			{
				return GetText();
			}
		}
		else
		{
			return base.GetAttributeValue(property);
		}
		// Reached for any known X name that gives no answer, such as a set on a read-only property
		// or a child index out of range.
		return "";
	}

	protected internal bool IsXmlContent()
	{
		// Return true if the content is application/xml data
		textBuffer.Assign(GetResponseContentType());
		return textBuffer.Contains("application/xml");
	}

	protected internal override void WriteResponseLog(TextBuilder response)
	{
		// Ensure config has been restored since Reset may have cleared it 
		ConfigureOptions();

		// An empty response leaves Navigator just reset by ConfigureOptions, holding no document.
		if (response.Length() == 0) return;
		
		// Set the data for the component
		Navigator.SetInput(response.GetString());
		Navigator.Parse();
	}

	internal void InitializeDocument()
	{
		// Clear 
		SetupNavigator.Reset();
		SetupNavigator.SetOption(true);
	}

	internal void SetOption(string name, string value)
	{
		SetupNavigator.WriteElement(name, "", value);
	}

	internal void ConfigureOptions()
	{
		// Clear 
		Navigator.Reset();
		Navigator.SetOption(true);

		// Turn off XPath caching
		Navigator.Configure("StringProcessingOptions=1");

		// Turn off reevaluation of XPath after setting the value
		Navigator.Configure("ResolveXPathOnSet=False");
	}

	internal bool IsTrueValue()
	{
		// The comparison ignores case, so "TRUE" also counts; any other text, including empty,
		// gives false.
		return CompareIgnoreCase("true", GetText()) == 0;
	}

	internal int CountNodes()
	{
		textBuffer.Assign(GetText());
		return textBuffer.ParseInt();
	}

	internal long GetLongSize()
	{
		textBuffer.Assign(GetText());
		return textBuffer.ParseLong();
	}

	internal void SetIndexed(string path, int index)
	{
		SetIndexedPath(path, index, "");
	}

	internal void SetIndexedPath(string path, int index, string suffix)
	{
		// For example, SetIndexedPath("/a", 2, "/b") sets the path "/a/[2]/b".
		SetPath(path + "/[" + index + "]" + suffix);
	}

	internal bool TryMoveTo(string path)
	{
		return Navigator.TrySelect(path);
	}

	internal bool TryMoveToJoined(string path, string suffix)
	{
		return TryMoveTo(path + suffix);
	}

	internal bool TryReadPath(string path, string attribute, TextBuilder result)
	{
		String savedPath;
		savedPath = Navigator.GetXPath();
		if (!MoveToPath(path))
		{
			return false;
		}
		result.Assign(Navigator.GetAttribute(attribute));
		Navigator.SetXPath(savedPath);

		// Returns false for an empty attribute value as well as for a path that cannot be
		// selected, whereas TryReadValue returns true even when the text is empty.
		return result.Length() > 0;
	}

	internal bool TryReadValue(string path, TextBuilder result)
	{
		String savedPath;
		savedPath = Navigator.GetXPath();
		if (!MoveToPath(path))
		{
			return false;
		}
		result.Assign(Navigator.GetText());
		Navigator.SetXPath(savedPath);

		return true;
	}

	internal bool MoveToPath(string path)
	{
		return Navigator.TrySelect(path);
	}

	internal bool MoveToJoinedPath(string path, string suffix)
	{
		return MoveToPath(path + suffix);
	}

	internal bool HasIndexedPath(string path, int index, string suffix)
	{
		return MoveToPath(path + "/[" + index + "]" + suffix);
	}
  }
}
