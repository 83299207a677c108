/*
 * Holds HeliosStandalone instances with loaded environments in a thread-safe dictionary keyed by
 * each row's file path. LoadEnvironment creates and loads an instance, then registers it.
 * GetInstance removes that instance and hands it to the caller, who closes it through
 * ReleaseInstance. Dispose closes any instances that were never taken.
 */
using Valrefen.Core;
using Valrefen.Graphics;
using System.Collections.Concurrent;
using Valrefen.Helios;

namespace Valrefen.HeliosViewer
{
    public class HeliosEnvironmentManager : IDisposable
    {
        private readonly ConcurrentDictionary<string, HeliosStandalone> _environments;

        public HeliosEnvironmentManager()
        {
            _environments = new ConcurrentDictionary<string, HeliosStandalone>();
        }

        public bool LoadEnvironment(IHeliosCalculationBatchRow row) 
        {
            HeliosStandalone helios = CreateHeliosInstance();
            bool loaded = helios.OpenOrLoadEnvironment(row.FilePath, true);

            // TryAdd is attempted only after a successful load. A second load for a path already
            // present returns false and leaves the first instance in place.
            return loaded && _environments.TryAdd(row.FilePath, helios);
        }

        public HeliosStandalone? GetInstance(IHeliosCalculationBatchRow row)
        {
            // Removing instead of looking up means each loaded instance can be taken only once. A
            // second call for the same row returns null.
            if (_environments.TryRemove(row.FilePath, out HeliosStandalone? instance))
            {
                return instance;
            }

            return null;
        }

        public void ReleaseInstance(HeliosStandalone instance)
        {
            if(instance != null)
                instance.CloseEnvironment();
        }

        private HeliosStandalone CreateHeliosInstance()
        {
            // Must be false because in the batch calculation we are using this on a separate thread
            return new HeliosStandalone
            {
                EnableOpenGL = false, 
                CalculateCalcPointsMultiThreaded = true
            };
        }

        /// <summary>
        /// Disposes environments that are still in the dictionary.
        /// </summary>
        public void Dispose()
        {
            // Only instances not yet taken by GetInstance are still here to be closed.
            foreach (var kvp in _environments)
            {
                var helios = kvp.Value;
                helios?.CloseEnvironment();
            }
            _environments.Clear();
        }
    }
}
