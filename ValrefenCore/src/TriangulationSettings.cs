/*
 * Holds triangulation parameters as an immutable value: each With method returns a copy with one
 * property changed and leaves the instance it is called on untouched.
 */
using System;
using System.ComponentModel;

namespace Valrefen.Core
{
    /// <summary>
    /// ImmutableObject(true) tells System.ComponentModel consumers such as property grids to treat
    /// the object as read-only.
    /// </summary>
    [ImmutableObject(true)]
    public class TriangulationSettings
    {
        /// <summary>
        /// Defaults are zero for every angle, area and iteration count, except
        /// RefinementAreaFactor, which is 0.5.
        /// </summary>
        public TriangulationSettings()
            : this(0, 0, 0, 0.5, 0, 0)
        {

        }
        public TriangulationSettings(double minimumAngle, double maximumAngle, double maximumArea, double refinementAreaFactor, int refinementIterations, int smoothIterations)
        {
            this.MinimumAngle = minimumAngle;
            this.MaximumAngle = maximumAngle;
            this.MaximumArea = maximumArea;
            this.RefinementAreaFactor = refinementAreaFactor;
            this.RefinementIterations = refinementIterations;
            this.SmoothIterations = smoothIterations;
        }

        /// <summary>
        /// Private setters are written only by the constructors and on fresh copies inside
        /// ShallowCopyWith.
        /// </summary>
        public double MinimumAngle { get; private set; }
        public TriangulationSettings WithMinimumAngle(double value) => this.ShallowCopyWith(copy => copy.MinimumAngle = value);
        public double MaximumAngle { get; private set; }
        public TriangulationSettings WithMaximumAngle(double value) => this.ShallowCopyWith(copy => copy.MaximumAngle = value);
        public double MaximumArea { get; private set; }
        public TriangulationSettings WithMaximumArea(double value) => this.ShallowCopyWith(copy => copy.MaximumArea = value);
        public double RefinementAreaFactor { get; private set; }
        public TriangulationSettings WithRefinementAreaFactor(double value) => this.ShallowCopyWith(copy => copy.RefinementAreaFactor = value);
        public int RefinementIterations { get; private set; }
        public TriangulationSettings WithRefinementIterations(int value) => this.ShallowCopyWith(copy => copy.RefinementIterations = value);
        public int SmoothIterations { get; private set; }
        public TriangulationSettings WithSmoothIterations(int value) => this.ShallowCopyWith(copy => copy.SmoothIterations = value);

        /// <summary>
        /// MemberwiseClone copies all six properties at once. They are all double or int, so the
        /// copy shares no mutable state with the source. The action then overwrites one value on
        /// the copy only.
        /// </summary>
        private TriangulationSettings ShallowCopyWith(Action<TriangulationSettings> action)
        {
            var copy = (TriangulationSettings)this.MemberwiseClone();
            action(copy);
            return copy;
        }
    }
}
