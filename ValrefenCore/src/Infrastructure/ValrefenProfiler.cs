/*
 * Adds up elapsed time and call counts per named section against one Stopwatch that starts when
 * the profiler is built. Records are created on first use of a key and are never removed. Report
 * and ShowReport list every record, with ticks converted to seconds.
 */
using System.Diagnostics;
using System.Text;
using System.Windows.Forms;

namespace Valrefen.Core;

/// <summary>
/// Times named code sections: Toggle starts a section's clock and the next Toggle of the same key
/// stops it. Nothing is recorded while Enabled is false.
/// </summary>
public class ValrefenProfiler
{
    public static ValrefenProfiler Profiler { get; } = new ValrefenProfiler("Default Profiler");

    private readonly Stopwatch Watch = Stopwatch.StartNew();
    private readonly Dictionary<string, Record> Records = new();

    public ValrefenProfiler(string name) : this(name, false) { }

    public ValrefenProfiler(string name, bool enabled)
    {
        Name = name;
        Enabled = enabled;
    }

    public string Name { get; }

    public bool Enabled { get; set; }

    public void Toggle(string key)
    {
        if (!Enabled) return;
        var record = GetRecord(key);
        if (record.Started.HasValue)
        {
            // Only completed start and stop pairs add time, so a section that is still running
            // when Report is called adds nothing for that run.
            record.Ticks += Watch.ElapsedTicks - record.Started.Value;
            record.Started = null;
        }
        else
        {
            record.Started = Watch.ElapsedTicks;
            // Count counts starts, not stops, so an unfinished run is already counted.
            record.Count++;
        }
    }

    public void Increment(string key)
    {
        if (!Enabled) return;
        GetRecord(key).Count++;
    }

    public string Report()
    {
        var text = new StringBuilder();
        foreach (var pair in Records)
            text.AppendLine($"{pair.Key}:  {(double)pair.Value.Ticks / Stopwatch.Frequency:0.000} s,  count {pair.Value.Count}");
        return text.ToString();
    }

    public void ShowReport()
    {
        MessageBox.Show(Report(), "ValrefenProfiler Results:  " + Name);
    }

    private Record GetRecord(string key)
    {
        if (!Records.TryGetValue(key, out var record)) Records.Add(key, record = new Record());
        return record;
    }

    private class Record
    {
        public long? Started;
        public long Ticks;
        public long Count;
    }
}
