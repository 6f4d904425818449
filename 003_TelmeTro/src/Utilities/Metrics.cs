using System;

namespace TelmeTro.Utilities {
    /// <summary>
    /// Where do you find the most fun?  Timing this routine.  Here we go...
    /// </summary>
    public class Metrics {
    /// <summary>
    /// This constant is not read by any of the shown code.
    /// </summary>
    private const bool Enabled = false;

      DateTime _metricsNow, _metricsThen;
      public Metrics() {
        Reset();
      }
      public void Reset() {
        _metricsThen = DateTime.Now;
        _metricsNow = DateTime.Now;
      }
      public void reportElapsed(string tagName) {
      }

      public TimeSpan GetElapsed() {
        // Both timestamps are set only in Reset, so this shows only the tiny gap between the two
        // Now calls there.
        TimeSpan retVal = new TimeSpan(_metricsNow.Subtract(_metricsThen).Ticks);
        return retVal;
      }
  }
}
