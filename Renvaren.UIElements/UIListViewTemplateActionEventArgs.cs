using System;

namespace Renvaren.UIElements
{
  /// <summary>
  /// Provides data for template action events raised for list view items.
  /// </summary>
  public class UIListViewTemplateActionEventArgs : System.EventArgs
  {
    UITemplateActionEventArgs m_actionEvent;
    /// <summary>
    /// Index of the item the action came from, stored exactly as the constructor received it.
    /// </summary>
    int m_itemIndex;
    object m_itemData;
    /// <summary>
    /// creates a new instance of the UIListViewTemplateActionEventArgs class.
    /// </summary>
    /// <param name="action">Represents the UITemlateActionEventArgs args.</param>
    /// <param name="index">Represents the index of the item.</param>
    /// <param name="data">Represents the data value.</param>
    public UIListViewTemplateActionEventArgs(UITemplateActionEventArgs action, int index, object data)
    {
      // All three values are stored as given, and none of them is checked against null or range.
      m_actionEvent = action;
      m_itemIndex = index;
      m_itemData = data;
    }

    /// <summary>
    /// Gets the ActionEvent value.
    /// </summary>
    public UITemplateActionEventArgs ActionEvent
    {
      get { return m_actionEvent; }
    }
    /// <summary>
    /// Gets the ItemIndex value.
    /// </summary>
    public int ItemIndex
    {
      get { return m_itemIndex; }
    }
    /// <summary>
    /// Gets the ItemData value.
    /// </summary>
    public object ItemData
    {
      get { return m_itemData; }
    }
  }
}
