/*
 * Reads identity and version metadata of the assembly that contains this code. The Assembly object
 * is looked up once and cached, and every other property is worked out from it again on each read.
 */
using System;
using System.IO;
using System.Reflection;

internal static class AssemblyData
{
		private static Assembly _Assembly;
		public static Assembly Assembly {
			get {
				// The Assembly object is filled on the first read and reused after that. If two
				// threads read it at the same moment, each may call GetExecutingAssembly, and both
				// calls return the same assembly.
				if (_Assembly == null) {
					_Assembly = Assembly.GetExecutingAssembly();
				}
				return _Assembly;
			}
		}

		public static string Name {
			get {
				return Assembly.GetName().Name;
			}
		}
		
		public static string FileName {
			get {
				return Path.GetFileName(Location);
			}
		}

		public static string Location {
			get {
				return Path.GetFullPath(Assembly.Location);
			}
		}

		public static Version AssemblyVersion {
			get {
				return Assembly.GetName().Version;
			}
		}

		public static Version FileVersion {
			get {
				return new Version(Assembly.GetCustomAttribute<AssemblyFileVersionAttribute>().Version);
			}
		}

		public static string InformationalVersion {
			get {
				return Assembly.GetCustomAttribute<AssemblyInformationalVersionAttribute>().InformationalVersion;
			}
		}

		public static string NameAndAssemblyVersion {
			get {
				return $"{Name} {AssemblyVersion}";
			}
		}

		public static string NameAndFileVersion {
			get {
				return $"{Name} {FileVersion}";
			}
		}

		public static string Title {
			get {
				return Assembly.GetCustomAttribute<AssemblyTitleAttribute>().Title;
			}
		}

		public static string Product {
			get {
				return Assembly.GetCustomAttribute<AssemblyProductAttribute>().Product;
			}
		}
	}
