/*
 * Selects a Windows pixel format index for a device context by scoring candidates.
 * SelectPixelFormat asks Windows for a close match to a double-buffered, 32-bit color, 24-bit
 * depth OpenGL window format. It then walks every index up to the count DescribePixelFormat
 * reports, scores each with WeightPixelFormat and keeps the highest. The public properties,
 * defaulted in the constructor, decide which formats WeightPixelFormat rejects and what it
 * rewards.
 */
namespace Valrefen.Graphics.OpenGL.Pfd
{
	public class PixelFormatSelector
	{

		public bool AllowInstallableClientDriver { get; set; }
		public bool AllowMiniClientDriver { get; set; }

		public bool AllowHardwareRendering { get; set; }
		public bool AllowSoftwareRendering { get; set; }

		public PixelFormatDescriptorWrapper.RenderingMode DesiredRendering { get; set; }

		public int ColorDepth_Minimum { get; set; }
		public int ColorDepth_Maximum { get; set; }
		public int ColorDepth_Desired { get; set; }

		public int DepthBuffer_Minimum { get; set; }
		public int DepthBuffer_Maximum { get; set; }
		public int DepthBuffer_Desired { get; set; }

		public PixelFormatSelector()
		{
			AllowHardwareRendering = true;
			AllowSoftwareRendering = true;
			DesiredRendering = PixelFormatDescriptorWrapper.RenderingMode.Hardware;

			AllowInstallableClientDriver = true;
			// By default, formats from a mini client driver are rejected and formats from an
			// installable client driver are allowed.
			AllowMiniClientDriver = false;

			ColorDepth_Minimum = 16;
			ColorDepth_Desired = 32;
			ColorDepth_Maximum = 128;

			DepthBuffer_Minimum = 16;
			DepthBuffer_Desired = 24;
			DepthBuffer_Maximum = 64;
		}

		//// DCHDC handle to a device context
		public nint SelectPixelFormat(nint hdc)
		{
			nint choosenId;

			int n = System.Runtime.InteropServices.Marshal.SizeOf<PixelFormatDescriptorWrapper.PixelFormatDescriptor>();
			PixelFormatDescriptorWrapper.PixelFormatDescriptor pfd = new PixelFormatDescriptorWrapper.PixelFormatDescriptor();
			PixelFormatDescriptorWrapper.PixelFormatDescriptor describedPfd = new PixelFormatDescriptorWrapper.PixelFormatDescriptor();

			// The size field must hold the marshalled struct size for the Win32 calls to accept
			// the descriptor.
			pfd.nSize = (short)n;
			pfd.nVersion = 1;
			pfd.dwFlags = PixelFormatDescriptorWrapper.Flags.PFD_SUPPORT_OPENGL
						| PixelFormatDescriptorWrapper.Flags.PFD_DRAW_TO_WINDOW
						| PixelFormatDescriptorWrapper.Flags.PFD_DOUBLEBUFFER;
			// Zero selects the RGBA pixel type.
			pfd.iPixelType = 0;
			pfd.cColorBits = 32;
			pfd.cDepthBits = 24;

			choosenId = PixelFormatDescriptorWrapper.ChoosePixelFormat(hdc, ref pfd);

			// Its return value serves as the highest format index the loop below visits.
			int bestmatch = PixelFormatDescriptorWrapper.DescribePixelFormat(hdc, choosenId, n, ref describedPfd);

			if (choosenId == IntPtr.Zero || bestmatch == 0)
			{
				throw new System.InvalidOperationException("No valid OpenGL pixel formats found.");
			}
			// The weight of the format Windows returned is the starting score to beat.
			double choosenPfd_weight = WeightPixelFormat(describedPfd);

			//// http://msdn.microsoft.com/en-us/library/windows/desktop/dd318310.aspx
			for (int i = 1; i <= bestmatch; i++)
			{
				//// A return value of zero indicates an error; to get extended error information, call GetLastError.
				int newValue = PixelFormatDescriptorWrapper.DescribePixelFormat(hdc, (IntPtr)i, n, ref describedPfd);
				double newWeight = WeightPixelFormat(describedPfd);
				// The comparison is strictly greater, so ties keep the earlier choice and a format
				// scoring 0 never replaces the format Windows picked.
				if (newWeight > choosenPfd_weight)
				{
					//// We have a new winner
					pfd = describedPfd;
					choosenPfd_weight = newWeight;
					choosenId = i;
				}
			}

			return choosenId;
		}

		/**
		 * values calculated depending on pixelformat values
		 */
		private double WeightPixelFormat(PixelFormatDescriptorWrapper.PixelFormatDescriptor pfd)
		{

			double cost = 0;

			// A format scores 0 if its driver or mode is disallowed, if it lacks double buffering,
			// or if its color or depth bits fall outside the inclusive minimum-to-maximum range.
			if (!AllowInstallableClientDriver & pfd.Driver ==
				PixelFormatDescriptorWrapper.RenderingDriver.InstalledClientDriver)
			{
				return 0;
			}

			if (!AllowMiniClientDriver & pfd.Driver == PixelFormatDescriptorWrapper.RenderingDriver.MiniClientDriver)
			{
				return 0;
			}

			if (!AllowSoftwareRendering & pfd.Mode == PixelFormatDescriptorWrapper.RenderingMode.Software)
			{
				return 0;
			}

			if (!AllowHardwareRendering & pfd.Mode == PixelFormatDescriptorWrapper.RenderingMode.Hardware)
			{
				return 0;
			}

			if (!pfd.dwFlags.HasFlag(PixelFormatDescriptorWrapper.Flags.PFD_DOUBLEBUFFER)) {
				return 0;
			}

			if (pfd.cColorBits < ColorDepth_Minimum)
			{
				return 0;
			}

			if (pfd.cColorBits > ColorDepth_Maximum)
			{
				return 0;
			}

			if (pfd.cDepthBits < DepthBuffer_Minimum)
			{
				return 0;
			}

			if (pfd.cDepthBits > DepthBuffer_Maximum)
			{
				return 0;
			}

			// Matching the desired rendering mode adds 1.
			if (pfd.Mode == PixelFormatDescriptorWrapper.RenderingMode.Software & DesiredRendering ==
				PixelFormatDescriptorWrapper.RenderingMode.Software)
			{
				cost += 1;
			}

			if (pfd.Mode == PixelFormatDescriptorWrapper.RenderingMode.Hardware & DesiredRendering ==
				PixelFormatDescriptorWrapper.RenderingMode.Hardware)
			{
				cost += 1;
			}

			// Each depth term is 1 when the bits equal the desired value and halves for every
			// factor of two away from it. With the defaults, 32 color bits add 1 and 16 add 0.5,
			// so a hardware 32/24 format scores 1+1+1=3 against 2.5 for a hardware 16/24 format.
			cost += 1 / System.Math.Pow(2, System.Math.Abs(System.Math.Log(ColorDepth_Desired, 2) -
				System.Math.Log(System.Convert.ToDouble(pfd.cColorBits), 2)));
			cost += 1 / System.Math.Pow(2, System.Math.Abs(System.Math.Log(DepthBuffer_Desired, 2) -
				System.Math.Log(System.Convert.ToDouble(pfd.cDepthBits), 2)));

			// The highest possible score is 3, reached when the mode and both depths match their
			// desired values exactly.
			return cost;
		}
	}
}
