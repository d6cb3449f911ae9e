/*
 * Reads the link time stored in an assembly file's PE header, counted in seconds since 1970 UTC,
 * and returns it converted to the given time zone, or to local time when none is given.
 */
using System;
using System.Reflection;

namespace DortaTra.Core
{
	public static class BuildHelper
	{
		public static DateTime GetLinkerTime(this Assembly assembly, TimeZoneInfo target = null)
		{
			var filePath = assembly.Location;
			const int cPeHeaderOffset = 60;
			const int cLinkerTimestampOffset = 8;

			var buffer = new byte[2048];

			using (var stream = new System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read))
				stream.Read(buffer, 0, 2048);

			// The file offset at byte 60 must point within the first 2048 bytes read, or the next
			// ToInt32 throws.
			var offset = BitConverter.ToInt32(buffer, cPeHeaderOffset);
			var secondsSince1970 = BitConverter.ToInt32(buffer, offset + cLinkerTimestampOffset);
			var epoch = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);

			var linkTimeUtc = epoch.AddSeconds(secondsSince1970);
			
			var tz = target ?? TimeZoneInfo.Local;
			var localTime = TimeZoneInfo.ConvertTimeFromUtc(linkTimeUtc, tz);

			return localTime;
		}
	}
}
