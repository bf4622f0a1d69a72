using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Jallavik.FileSync.Common
{
  /// <summary>
  /// Each setter runs on the UI thread. From a worker thread it queues the change with BeginInvoke
  /// and returns without waiting, so calls made one after another are applied in the order they
  /// were made.
  /// </summary>
  public static class CrossThreadControlBinder
  {
    public static void SetSelectedTab(TabControl control, TabPage page)
    {
      if (control.InvokeRequired)
      {
        Action<TabControl, TabPage> safe_set_select_tab = (m_control, m_page) =>
        {
          m_control.SelectedTab = m_page;
        };
        // BeginInvoke does not block the caller, so the tab may not be selected yet when this
        // method returns.
        control.BeginInvoke(safe_set_select_tab, new object[] { control, page });
      }
      else
      {
        control.SelectedTab = page;
      }
    }

    /// <summary>
    /// Thread safe way to set text to a base control
    /// </summary>
    /// <param name="text"></param>
    /// <param name="box"></param>
    public static void SetText(string text, TextBox box)
    {
      if (box.InvokeRequired)
      {
        // Refresh is called right after the update so the control repaints even while the UI
        // thread is busy.
        Action<string, TextBox> safe_set_text = (text_alt, box_alt) =>
        {
          box_alt.Text = text_alt;
          box_alt.Refresh();
        };
        box.BeginInvoke(safe_set_text, new object[] { text, box });
      }
      else
      {
        box.Text = text;
        box.Refresh();
      }
    }

    /// <summary>
    /// Thread safe way to set the text to a Label control
    /// </summary>
    /// <param name="text">value to set</param>
    /// <param name="box">label that you wish to set</param>
    public static void SetText(string text, Label box)
    {
      if (box.InvokeRequired)
      {
        Action<string, Label> safe_set_label = (text_alt, box_alt) =>
        {
          box_alt.Text = text_alt;
          box_alt.Refresh();
        };
        box.BeginInvoke(safe_set_label, new object[] { text, box });
      }
      else
      {
        box.Text = text;
        box.Refresh();
      }
    }

    public static void SetForeColor(Color value, Label box)
    {
      if (box.InvokeRequired)
      {
        Action<Color, Label> safe_set_label = (value_alt, box_alt) =>
        {
          box_alt.ForeColor = value_alt;
          box_alt.Refresh();
        };
        box.BeginInvoke(safe_set_label, new object[] { value, box });
      }
      else
      {
        box.ForeColor = value;
        box.Refresh();
      }
    }

    /// <summary>
    /// Thread safe way to append text on a text box
    /// </summary>
    /// <param name="text">text to set</param>
    /// <param name="box">text box we wish to set</param>
    public static void AppendText(string text, TextBox box)
    {
      if (box.InvokeRequired)
      {
        Action<string, TextBox> safe_set_text = (text_alt, box_alt) =>
        {
          box_alt.AppendText(text_alt);
          box_alt.Refresh();
        };
        box.BeginInvoke(safe_set_text, new object[] { text, box });
      }
      else
      {
        box.AppendText(text);
        box.Refresh();
      }
    }

    /// <summary>
    /// Thread safe way to set the progress bar from a different thread
    /// </summary>
    /// <param name="value">Value to set</param>
    public static void SetValue(int value, ProgressBar bar)
    {
      // Assigning a value outside the bar's Minimum to Maximum range throws an
      // ArgumentOutOfRangeException. When the call is queued, the exception is raised on the UI
      // thread rather than to the caller.
      if (bar.InvokeRequired)
      {
        Action<int, ProgressBar> safe_set_progress = (value_alt, bar_alt) =>
        {
          bar_alt.Value = value_alt;
          bar_alt.Refresh();
        };
        bar.BeginInvoke(safe_set_progress, new object[] { value, bar });
      }
      else
      {
        bar.Value = value;
        bar.Refresh();
      }
    }

    /// <summary>
    /// The list becomes the DataSource, so later changes to it are not shown until the DataSource
    /// is assigned again.
    /// </summary>
    public static void SetItemsToComboBox(List<String> items, ComboBox box)
    {
      if (box.InvokeRequired)
      {
        Action<List<string>, ComboBox> safe_set_items = (items_alt, box_alt) =>
        {
          box_alt.DataSource = items_alt;
        };
        box.BeginInvoke(safe_set_items, new object[] { items, box });
      }
      else
      {
        box.DataSource = items;
      }

    }
  }
}
