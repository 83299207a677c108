using System;
using System.Runtime.InteropServices;
using Valrefen.Core;


namespace Valrefen.Helios
{
    /// <summary>
    /// Managed wrapper class for the OLE/COM SAFEARRAY.  Has methods to create a safe array, destroy a safe array,
    /// and convert to/from a managed array.
    /// </summary>
    public sealed class HeliosSafeArray
    {
        #region Windows OLEAUT32.DLL function imports...

        /// <summary>
        /// These are the OLE Automation SAFEARRAY functions. Most return an HRESULT, where 0 means
        /// success.
        /// </summary>
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayCreate", CallingConvention = CallingConvention.StdCall)]
        private static extern IntPtr SafeArrayCreate(VarEnum dataType, Int32 dimensions, SAFEARRAYBOUND[] bounds);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayDestroy", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayDestroy(IntPtr safeArray);
        /// <summary>
        /// One entry point is bound three times with different ref types, so the right overload
        /// must match the VarEnum the array was created with: VT_I4 for Int32, VT_R4 for Single,
        /// VT_R8 for Double.
        /// </summary>
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayPutElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayPutElementInteger(IntPtr safeArray, Int32[] indices, ref Int32 value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetElementInteger(IntPtr safeArray, Int32[] indices, ref Int32 value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayPutElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayPutElementSingle(IntPtr safeArray, Int32[] indices, ref Single value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetElementSingle(IntPtr safeArray, Int32[] indices, ref Single value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayPutElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayPutElementDouble(IntPtr safeArray, Int32[] indices, ref Double value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetElement", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetElementDouble(IntPtr safeArray, Int32[] indices, ref Double value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetDim", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetDim(IntPtr safeArray);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetLBound", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetLBound(IntPtr safeArray, Int32 dimension, ref Int32 value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayGetUBound", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayGetUBound(IntPtr safeArray, Int32 dimension, ref Int32 value);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayAccessData", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayAccessData(IntPtr safeArray, IntPtr data);
        [DllImport("Oleaut32.dll", EntryPoint = "SafeArrayUnaccessData", CallingConvention = CallingConvention.StdCall)]
        private static extern Int32 SafeArrayUnaccessData(IntPtr safeArray);

        #endregion

        #region Other structures...

        /// <summary>
        /// The fields follow the native layout order, element count then lower bound, so they must
        /// not be reordered.
        /// </summary>
        private struct SAFEARRAYBOUND
        {
            public Int32 Length;
            public Int32 LowerBound;
        }

        #endregion

        #region Constructors...

        private HeliosSafeArray() { }

        #endregion

        #region Externally-accessible static methods...

        /// <summary>
        /// Create an empty safe array given the data type and lengths of the items in each dimension.
        /// </summary>
        /// <param name="lengthsForEachDimension">The lengths of the items in each dimension.  (Something like int[100,200],
        /// the two dimensions in the array would be 100 and 200, respectively.)</param>
        /// <returns>Created safe array.</returns>
        public static IntPtr CreateEmptySafeArray<T>(params Int32[] lengthsForEachDimension)
        {
            // T must be Int32, Single or Double; any other type throws ArgumentException before
            // anything is allocated.
            return CreateEmptySafeArray(GetDataType<T>(), lengthsForEachDimension);
        }

        /// <summary>
        /// Destroy a safe array given its handle.  (All safe arrays must eventually be destroyed to free up memory.)
        /// </summary>
        /// <param name="safeArray">The pointer (typically obtained from COM) to the safe array.</param>
        /// <returns>true if array was destroyed successfully.</returns>
        public static bool DestroySafeArray(IntPtr safeArray)
        {
            try
            {
                // A zero handle is treated as already destroyed, so passing it is a successful
                // no-op.
                if (safeArray == IntPtr.Zero)
                    return true;

                // Succeeds only when SafeArrayDestroy returns 0. A non-zero HRESULT gives false
                // and does not throw.
                return (SafeArrayDestroy(safeArray) == 0);
            }
            catch (Exception ex)
            {
                ex.Log("Could not destroy safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a managed array of Int32 structures to a safe array.
        /// </summary>
        /// <param name="data">The managed array to convert from.</param>
        /// <returns>Converted safe array.</returns>
        public static IntPtr ConvertToSafeArray(Int32[] data)
        {
            try
            {
                // The caller owns the returned handle and must free it with DestroySafeArray. A
                // null data argument throws here, which is logged and rethrown.
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_I4, [data.GetLength(0)]);

                // A C# vector always starts at 0, so the managed index also serves as the safe
                // array index. For 3 items, indexes 0 to 2 are copied.
                for (int i = data.GetLowerBound(0), stop_i = data.GetLength(0) - 1; i <= stop_i; i++)
                {
                    // The HRESULT from each put is ignored, so an element that fails to copy
                    // leaves its slot at the created array's initial value.
                    SafeArrayPutElementInteger(safeArray, new Int32[] { i }, ref data[i]);
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a managed array of Single structures to a safe array.
        /// </summary>
        /// <param name="data">The managed array to convert from.</param>
        /// <returns>Converted safe array.</returns>
        public static IntPtr ConvertToSafeArray(Single[] data)
        {
            try
            {
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_R4, [data.GetLength(0)]);

                for (int i = data.GetLowerBound(0), stop = data.GetLength(0) - 1; i <= stop; i++)
                {
                    SafeArrayPutElementSingle(safeArray, new Int32[] { i }, ref data[i]);
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a managed array of Double structures to a safe array.
        /// </summary>
        /// <param name="data">The managed array to convert from.</param>
        /// <returns>Converted safe array.</returns>
        public static IntPtr ConvertToSafeArray(Double[] data)
        {
            try
            {
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_R8, [data.GetLength(0)]);

                for (int i = data.GetLowerBound(0), stop_i = data.GetLength(0) - 1; i <= stop_i; i++)
                {
                    SafeArrayPutElementDouble(safeArray, new Int32[] { i }, ref data[i]);
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        // overloaded converters (2D arrays)

        /// <summary>
        /// Convert from a two-dimensional Int32 array.
        /// </summary>
        public static IntPtr ConvertToSafeArray(Int32[,] data)
        {
            try
            {
                // Dimension order is kept as given: element [i, j] goes to safe array index {i,
                // j}. For data[2,3], the bounds are 2 and 3, both starting at 0.
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_I4, [data.GetLength(0), data.GetLength(1)]);

                for (int i = data.GetLowerBound(0), stop_i = data.GetLength(0) - 1; i <= stop_i; i++)
                {
                    for (int j = data.GetLowerBound(1), stop_j = data.GetLength(1) - 1; j <= stop_j; j++)
                    {
                        SafeArrayPutElementInteger(safeArray, new Int32[] { i, j }, ref data[i, j]);
                    }
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert from a two-dimensional Single array.
        /// </summary>
        public static IntPtr ConvertToSafeArray(Single[,] data)
        {
            try
            {
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_R4, [data.GetLength(0), data.GetLength(1)]);

                for (int i = data.GetLowerBound(0), stop_i = data.GetLength(0) - 1; i <= stop_i; i++)
                {
                    for (int j = data.GetLowerBound(1), stop_j = data.GetLength(1) - 1; j <= stop_j; j++)
                    {
                        SafeArrayPutElementSingle(safeArray, new Int32[] { i, j }, ref data[i, j]);
                    }
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert from a two-dimensional Double array.
        /// </summary>
        public static IntPtr ConvertToSafeArray(Double[,] data)
        {
            try
            {
                IntPtr safeArray = CreateEmptySafeArray(VarEnum.VT_R8, [data.GetLength(0), data.GetLength(1)]);

                for (int i = data.GetLowerBound(0), stop_i = data.GetLength(0) - 1; i <= stop_i; i++)
                {
                    for (int j = data.GetLowerBound(1), stop_j = data.GetLength(1) - 1; j <= stop_j; j++)
                    {
                        SafeArrayPutElementDouble(safeArray, new Int32[] { i, j }, ref data[i, j]);
                    }
                }

                return safeArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert managed array to safe array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a safe array to a one-dimensional managed (C#) array of Int32.
        /// </summary>
        /// <param name="safeArray">The safe array to convert from.</param>
        /// <returns>Converted managed array.</returns>
        public static Int32[] ConvertToManagedArrayInteger1d(IntPtr safeArray)
        {
            try
            {
                // Reads the bounds of every dimension, but only dimension 0 is used. Native
                // dimension numbers start at 1, hence dim + 1.
                Int32 dims = SafeArrayGetDim(safeArray);

                Int32[] lowerBounds = new Int32[dims];
                Int32[] upperBounds = new Int32[dims];

                for (int dim = 0, stop_dim = dims - 1; dim <= stop_dim; dim++)
                {
                    SafeArrayGetLBound(safeArray, dim + 1, ref lowerBounds[dim]);
                    SafeArrayGetUBound(safeArray, dim + 1, ref upperBounds[dim]);
                }

                // The array is sized to upper bound + 1, so each native index maps to the same
                // managed index. With bounds 2..4, the result has length 5, and slots 0 and 1 stay
                // 0. A negative lower bound would index out of range.
                Int32[] managedArray = new Int32[upperBounds[0] + 1];

                for (int i = lowerBounds[0], stop_i = (upperBounds[0]); i <= stop_i; i++)
                {
                    // The HRESULT is ignored, so an element that cannot be read stays 0.
                    SafeArrayGetElementInteger(safeArray, new Int32[] { i }, ref managedArray[i]);
                }

                return managedArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert safe array to managed array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a safe array to a one-dimensional managed (C#) array of Double.
        /// </summary>
        /// <param name="safeArray">The safe array to convert from.</param>
        /// <returns>Converted managed array.</returns>
        public static Double[] ConvertToManagedArrayDouble1d(IntPtr safeArray)
        {
            try
            {
                Int32 dims = SafeArrayGetDim(safeArray);

                Int32[] lowerBounds = new Int32[dims];
                Int32[] upperBounds = new Int32[dims];

                for (int dim = 0, stop_dim = dims - 1; dim <= stop_dim; dim++)
                {
                    SafeArrayGetLBound(safeArray, dim + 1, ref lowerBounds[dim]);
                    SafeArrayGetUBound(safeArray, dim + 1, ref upperBounds[dim]);
                }

                Double[] managedArray = new Double[upperBounds[0] + 1];

                for (int i = lowerBounds[0], stop_i = (upperBounds[0]); i <= stop_i; i++)
                {
                    SafeArrayGetElementDouble(safeArray, new Int32[] { i }, ref managedArray[i]);
                }

                return managedArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert safe array to managed array.");
                throw;
            }
        }

        /// <summary>
        /// Convert a safe array to a two-dimensional managed (C#) array of Double.
        /// </summary>
        /// <param name="safeArray">The safe array to convert from.</param>
        /// <returns>Converted managed array.</returns>
        public static Double[,] ConvertToManagedArrayDouble2d(IntPtr safeArray)
        {
            try
            {
                Int32 dims = SafeArrayGetDim(safeArray);

                Int32[] lowerBounds = new Int32[dims];
                Int32[] upperBounds = new Int32[dims];

                for (int dim = 0, stop_dim = dims - 1; dim <= stop_dim; dim++)
                {
                    SafeArrayGetLBound(safeArray, dim + 1, ref lowerBounds[dim]);
                    SafeArrayGetUBound(safeArray, dim + 1, ref upperBounds[dim]);
                }

                // This assumes at least two dimensions; a 1-D safe array leaves upperBounds[1] out
                // of range, which throws and is logged and rethrown. Each dimension is sized to
                // its upper bound + 1, matching the 1-D rule.
                Double[,] managedArray = new Double[upperBounds[0] + 1, upperBounds[1] + 1];

                for (int i = lowerBounds[0], stop_i = upperBounds[0]; i <= stop_i; i++)
                {
                    for (int j = lowerBounds[1], stop_j = upperBounds[1]; j <= stop_j; j++)
                    {
                        SafeArrayGetElementDouble(safeArray, new Int32[] { i, j }, ref managedArray[i, j]);
                    }
                }

                return managedArray;
            }
            catch (Exception ex)
            {
                ex.Log("Could not convert safe array to managed array.");
                throw;
            }
        }

        #endregion

        #region Private methods...

        /// <summary>
        /// Create an empty zero-based safe array of the given data type with the given lengths in each dimension.
        /// </summary>
        /// <param name="dataType">The data type of the items in the array.</param>
        /// <param name="lengthsForEachDimension">The lengths of the items in each dimension.</param>
        /// <returns>Created safe array.</returns>
        private static IntPtr CreateEmptySafeArray(VarEnum dataType, Int32[] lengthsForEachDimension)
        {
            try
            {
                SAFEARRAYBOUND[] bounds = new SAFEARRAYBOUND[lengthsForEachDimension.Length];

                for (int dim = 0, stop_dim = bounds.Length - 1; dim <= stop_dim; dim++)
                {
                    // Every array created here starts at 0, so an array this class creates and
                    // later converts back has no unused leading slots.
                    bounds[dim].LowerBound = 0;
                    bounds[dim].Length = lengthsForEachDimension[dim];
                }

                // A null handle from SafeArrayCreate, for example on a bad type or a negative
                // length, is returned to the caller as it is, with no check.
                return SafeArrayCreate(dataType, bounds.Length, bounds);
            }
            catch (Exception ex)
            {
                ex.Log("Could not create safe array.");
                throw;
            }
        }

        /// <summary>
        /// Maps a managed type to the matching variant type. The mapping must agree with the put
        /// and get overloads above.
        /// </summary>
        private static VarEnum GetDataType<T>()
        {
            Type type = typeof(T);

            switch (type)
            {
                case var t when t == typeof(Int32):
                    return VarEnum.VT_I4;
                case var t when t == typeof(Single):
                    return VarEnum.VT_R4;
                case var t when t == typeof(Double):
                    return VarEnum.VT_R8;
                default:
                    throw new ArgumentException("Unsupported safe array data type:  " + type.FullName);
            }
        }

        #endregion
    }
}
