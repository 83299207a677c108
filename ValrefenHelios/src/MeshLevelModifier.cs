using Valrefen.Core;
using System.ComponentModel;

namespace Valrefen.Helios
{
    [TypeConverter(typeof(EnumLocalizationConverter))]
    public enum MeshLevelModifier
    {
        /// <summary>3 elements/patch</summary>
        Minus8 = -8,
        /// <summary>6 elements/patch</summary>
        Minus7 = -7,
        /// <summary>12 elements/patch</summary>
        Minus6 = -6,
        /// <summary>24 elements/patch</summary>
        Minus5 = -5,
        /// <summary>48 elements/patch</summary>
        Minus4 = -4,
        /// <summary>3 elements/enviroment</summary>
        Minus3 = -3,
        /// <summary>40 elements/environment</summary>
        Minus2 = -2,
        /// <summary>Environment: 100 elements/environment.  Luminaires: *2 elements</summary>
        Minus1 = -1,
        /// <summary>Environment: 1000 elements/meter squared.  Luminaires: *1</summary>
        Zero = 0,
        /// <summary>Environment: 4000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus1 = 1,
        /// <summary>Environment: 16,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus2 = 2,
        /// <summary>Environment: 25,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus3 = 3,
        /// <summary>Environment: 49,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus4 = 4,
        /// <summary>Environment: 64,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus5 = 5,
        /// <summary>Environment: 81,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus6 = 6,
        /// <summary>Environment: 10,000 elements/meter squared  .  Luminaires: *1 elements</summary>
        Plus7 = 7,
        /// <summary>Environment: 256,000 elements/meter squared.  Luminaires: *1 elements</summary>
        Plus8 = 8
    }
}
