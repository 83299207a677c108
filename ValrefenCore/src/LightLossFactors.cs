/*
 * Holds an immutable list of light loss factors, a mode flag and an optional explicit total
 * factor. The total is either supplied to a constructor or computed on first read as the product
 * of every factor's value, then cached. Each With method builds a new instance instead of changing
 * this one. For serialization, the mode flag and a List copy of Factors are written. The total
 * field is not serialized, so after deserialization the total is recomputed from the factors.
 */
namespace Valrefen.Core
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Immutable;
    using System.ComponentModel;
    using System.Linq;
    using System.Runtime.Serialization;

    /// <summary>
    /// An immutable set of light loss factors.
    /// </summary>
    [ImmutableObject(true)]
    [DataContract(Namespace = "")]
    public class LightLossFactors
    {
        // Simple vs advanced modes should never be determined by a particular factor being present or not, just this flag
        [DataMember(Name = "AdvancedMode")]
        private bool _AdvancedMode;

        /// <summary>
        /// Set only by the constructors that take a total LightLossFactor. Otherwise it stays null
        /// until TotalLightLossFactor first caches the computed product.
        /// </summary>
        private LightLossFactor _TotalLightLossFactor;

        /// <summary>
        /// An empty list goes through the IEnumerable constructor, so this gives advanced mode with
        /// a total of 1.0, the empty product.
        /// </summary>
        public LightLossFactors()
            : this(new List<LightLossFactor>())
        {
        }

        /// <summary>
        /// Simple mode with a single Total-type factor in Factors and no explicit total. Reading
        /// the total multiplies 1.0 by that one value, so LightLossFactors(0.8) reports 0.8.
        /// </summary>
        public LightLossFactors(double totalLightLossFactor)
        {
            var llf = new LightLossFactor(LightLossFactorType.Total, "Total Light Loss Factor", "LLF", totalLightLossFactor);
            this.Factors = new[] { llf }.ToImmutableList();
            _AdvancedMode = false;
        }

        public LightLossFactors(IEnumerable<LightLossFactor> factors)
        {
            this.Factors = factors.ToImmutableList();
            _AdvancedMode = true;
        }

        public LightLossFactors(ImmutableList<LightLossFactor> factors)
        {
            this.Factors = factors;
            _AdvancedMode = true;
        }

        public LightLossFactors(LightLossFactor totalLightLossFactor, IEnumerable<LightLossFactor> factors)
        {
            _TotalLightLossFactor = totalLightLossFactor;
            this.Factors = factors.ToImmutableList();
            _AdvancedMode = false;
        }

        public LightLossFactors(LightLossFactor totalLightLossFactor, ImmutableList<LightLossFactor> factors)
        {
            _TotalLightLossFactor = totalLightLossFactor;
            this.Factors = factors;
            _AdvancedMode = false;
        }

        public bool AdvancedMode { get { return _AdvancedMode; } }

        public ImmutableList<LightLossFactor> Factors { get; private set; }

        /// <summary>
        /// Gives the serializer a List copy of Factors. On deserialization, the setter replaces
        /// Factors with an immutable copy of the list it receives.
        /// </summary>
        [DataMember(Name = "Factors")]
        private List<LightLossFactor> FactorsSerialization
        {
            get
            {
                return this.Factors.ToList();
            }
            set
            {
                this.Factors = value.ToImmutableList();
            }
        }

        public LightLossFactor this[LightLossFactorType factorType]
        {
            get
            {
                // Returns null when no factor of that type is present. If types repeat, only the
                // first match is returned.
                return this.Factors.FirstOrDefault(q => q.Type == factorType);
            }
        }

        /// <summary>
        /// A factor of factorType must be present, because the indexer yields null otherwise. The
        /// result comes from the list-only constructor, so it is always in advanced mode and any
        /// explicit total is dropped and recomputed.
        /// </summary>
        public LightLossFactors WithFactorValue(LightLossFactorType factorType, double value)
        {
            var factor = this[factorType];
            return new LightLossFactors(this.Factors.Replace(factor, factor.WithValue(value)));
        }

        public LightLossFactor TotalLightLossFactor
        {
            get
            {
                // The ?? operator only runs the product calculation while the field is still null.
                // An explicit total from a constructor is returned unchanged.
                return _TotalLightLossFactor ?? (_TotalLightLossFactor = CalculateTotalLightLossFactor());
            }
        }

        /// <summary>
        /// Multiplies in every entry, whatever its type. For example, BF 0.9 and LLD 0.8 give 1.0 ×
        /// 0.9 × 0.8 = 0.72.
        /// </summary>
        private LightLossFactor CalculateTotalLightLossFactor()
        {
            var acc = 1.0;
            foreach (var factor in this.Factors)
            {
                acc *= factor.Value;
            }
            return new LightLossFactor(LightLossFactorType.Total, "Total Light Loss Factor", "LLF", acc);
        }

        public LightLossFactors WithTotalLightLossFactor(double value)
        {
            // Keeps the existing factors but pins an explicit total, which also switches the
            // result to simple mode. From then on the total no longer follows the factor values.
            return new LightLossFactors(TotalLightLossFactor.WithValue(value), Factors);
        }

        /// <summary>
        /// None of these seven factors is given a value, so each one takes whatever the
        /// three-argument LightLossFactor constructor assigns.
        /// </summary>
        public static List<LightLossFactor> CreateElumToolsLightLossFactors()
        {
            return new List<LightLossFactor>
            {
                new LightLossFactor(LightLossFactorType.TemperatureFactor, "Temperature Factor", "TF"),
                new LightLossFactor(LightLossFactorType.VoltageFactor, "Voltage Factor", "VF"),
                new LightLossFactor(LightLossFactorType.BallastFactor, "Ballast Factor", "BF"),
                new LightLossFactor(LightLossFactorType.LampTiltFactor, "Lamp Tilt Factor", "LTF"),
                new LightLossFactor(LightLossFactorType.SurfaceDirtDepreciation, "Surface Dirt Depreciation", "SDD"),
                new LightLossFactor(LightLossFactorType.LampLumenDepreciation, "Lamp Lumen Depreciation", "LLD"),
                new LightLossFactor(LightLossFactorType.LuminaireDirtDepreciation, "Luminaire Dirt Depreciation", "LDD")
            };
        }

        public static List<LightLossFactor> CreateSourceLightLossFactors(double ballastFactor, double lightLossFactor)
        {
            return new List<LightLossFactor>
            {
                new LightLossFactor(LightLossFactorType.BallastFactor, "Ballast Factor", "BF", ballastFactor),
                new LightLossFactor(LightLossFactorType.Total, "Total Light Loss Factor", "LLF", lightLossFactor)
            };
        }
    }
}
