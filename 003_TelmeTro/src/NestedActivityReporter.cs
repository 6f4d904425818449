using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DraraVan;



namespace TelmeTro
{
  /// <summary>
  /// Passes nested progress messages to UI listeners. Messages are addressed by key paths joined
  /// with the delimiter, and elapsed time is measured per key.
  /// </summary>
  public class NestedActivityReporter : INestedActivityReporter
  {
#region events
    public delegate void MessageAddedHandler(string parentKeyPath, string key, string message, ReporterMessageType messageType, DateTime timeStamp, bool timed);
    public delegate void MessageUpdatedHandler(string parentKeyPath, string key, string message, ReporterMessageType messageType, DateTime start, DateTime end, TimeSpan duration, bool append);
    public delegate void MessageRemovedHandler(string key);

    public event MessageAddedHandler MessageAdded;              // declares an event
    public event MessageUpdatedHandler MessageUpdated;          // declares an event
    public event MessageRemovedHandler MessageRemoved;          // declares an event


    #endregion

#region fields 
    private static string __keyDelim = "~";
    private static int _reporterKeyCounter = 0;
    private bool _prependTimeStamp;
    #endregion fields

#region implementation of INestedActivityReporter
    public void AddMessage(string parentKeyPath, string key, string message, ReporterMessageType messageType, bool startTimed)
    {
      // A single timestamp is used both to start the timer and to report the message, so the two
      // always agree.
      DateTime now = DateTime.Now; 
      if (startTimed)
        _startTimes[key] = now;
      if (_prependTimeStamp)
        message = prependDatetime(message);
      if (MessageAdded != null) // safety check to ensure that an Invoke won't be performed and cause a null ref exception
      {
        MessageAdded(parentKeyPath,
          key,
          message,
          messageType,
          now, 
          startTimed);
      }
    }


    public void UpdateMessage(string parentKey, string key, string message, ReporterMessageType messageType, bool endTimed, bool append)
    {
      // start stays at the "null" date and duration stays zero unless timing was requested and the
      // key was started with startTimed.
      DateTime start = DateTime.MinValue;
      Utils.SetDateToNull(ref start);
      DateTime end = DateTime.Now;
      string endTime = "";
      TimeSpan duration = new TimeSpan(0);

      if (endTimed && _startTimes.ContainsKey(key))
      {
        start = _startTimes[key];
        duration = end.Subtract(start);
      }
      // endTime is always empty here, so this only adds one trailing space to the message.
      message = message + " " + endTime;
      if (MessageUpdated != null) // safety check to ensure that an Invoke won't be performed and cause a null ref exception
      {
        MessageUpdated(parentKey,
          key,
          message,
          messageType,
					start,
					end,
					duration, 
					append);
      }
    }


    public void RemoveMessage(string key)
    {
      if (MessageRemoved != null) // safety check to ensure that an Invoke won't be performed and cause a null ref exception
      {
        MessageRemoved(key);
      }
    }

    /// <summary>
    /// A blank parent yields the child key alone; otherwise "a~b" style paths are built using the
    /// current delimiter.
    /// </summary>
    public static string AppendKey(string parentKeyPath, string childKey)
    {
      if(Utils.IsBlank(parentKeyPath))
      {
        return childKey;
      }
      else
      {
        return parentKeyPath + __keyDelim + childKey;
      }
    }


    /// <summary>
    /// The delimiter is static, so changing it affects every reporter and every path built
    /// afterwards.
    /// </summary>
    public static string KeyPathDelimeter
    {
      get { return __keyDelim; }
      set { __keyDelim = value; }
    }

    /// <summary>
    /// The counter is static, so keys are unique across all reporter instances, but the increment
    /// is not atomic.
    /// </summary>
    public string GetReporterKey()
    {
      _reporterKeyCounter++;
      return _reporterKeyCounter.ToString();
    }

    private string prependDatetime(string message)
    {
      DateTime now;
      string messageOut;

      try
      {
        now = System.DateTime.Now;
        // Fields are not zero-padded; for example 9:05:03 appears as "9:5:3".
        messageOut = now.Hour.ToString() + ":" + now.Minute.ToString() + ":" + now.Second.ToString() + " " + message;
      }
      catch(Exception ex)
      {
        Logging.LogException(ex);
        // safety net, just show the message, since this would only be a problem
        // with formatting of the date.
        messageOut = message;
      }
      return messageOut;
    }


    private System.Collections.Generic.SortedDictionary<string, DateTime> _startTimes = new System.Collections.Generic.SortedDictionary<string, DateTime>();
    #endregion implementation of INestedActivityReporter
  }
}
