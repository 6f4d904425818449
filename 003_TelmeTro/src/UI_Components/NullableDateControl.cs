/*
 * A date input that can hold no value: a disabled text box laid over the picker hides its date
 * while the control is null. Setting SelectedValue clears the null state and pushes the date into
 * the picker, and opening the drop-down also clears it. Changes of the null state raise
 * EnableEntryChanged and picker value changes raise SelectionChanged, both skipped while
 * _eventsDisabled is set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TelmeTro.UI_Components
{

  public partial class NullableDateControl : UserControl
  {

    public delegate void SelectionChangedEventHandler(object Sender);
    public event SelectionChangedEventHandler SelectionChanged;

    public delegate void EnabledChangedEventHandler(object Sender);
    public event EnabledChangedEventHandler EnableEntryChanged;

    public NullableDateControl()
    {
      InitializeComponent();
      this.BackColor = Color.Transparent;
    }

    DateTime _selectedValue;
    bool _eventsDisabled = false;
    bool _isNull = true;

    [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
    public DateTime SelectedValue
    {
      get
      {
        // Reads the picker even while IsNull is true, so callers must check IsNull to tell a
        // chosen date from whatever the picker holds.
        _selectedValue = dtpDate.Value;
        return _selectedValue;
      }

      set
      {
        _selectedValue = value;
        // IsNull is cleared before the value goes in, so a rejected date in selectDateValue can
        // set it back to true.
        IsNull = false;
        selectDateValue(_selectedValue);
      }
    }

    [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
    public bool IsNull
    {
      get { return _isNull; }
      set
      {
        // Only a real change updates the cover and raises EnableEntryChanged, so repeated sets
        // fire nothing.
        if (_isNull != value)
        {
          _isNull = value;
          updateControlState(_isNull);
          fireEnabledChanged();
        }
      }
    }

    private void selectDateValue(DateTime dateTimeVal)
    {
      try
      {
        // The picker rejects values outside its MinDate and MaxDate. The error is logged and the
        // control returned to the null state.
        dtpDate.Value = dateTimeVal;
      }
      catch (Exception ex)
      {
        Logging.LogException(ex);
        IsNull = true;
      }
    }


    private void dtpDate_DropDown(object sender, EventArgs e)
    {
      IsNull = false;
    }

    private void updateControlState(bool state)
    {
      // The cover is shown exactly while the control is null.
      txtDateCover.Visible = state;
    }

    private void fireEnabledChanged()
    {
      if (!_eventsDisabled && EnableEntryChanged != null)
      {
        EnableEntryChanged(this);
      }
    }

    private void fireSelectionChanged()
    {
      if (!_eventsDisabled && SelectionChanged != null)
      {
        SelectionChanged(this);
      }
    }

    private void dtpDate_ValueChanged(object sender, EventArgs e)
    {
      fireSelectionChanged();
    }


    private void txtDateCover_Click(object sender, EventArgs e)
    {
    }

    private void NullableDateControl_Resize(object sender, EventArgs e)
    {
      // The cover stops short of the picker's right end; a 200-wide picker gets a 170-wide cover,
      // a 150-wide one gets 135.
      if (dtpDate.Width >= 196)
      {
        txtDateCover.Width = dtpDate.Width - 30;
      }
      else
      {
        txtDateCover.Width = dtpDate.Width - 15;
      }

    }

  }
}
