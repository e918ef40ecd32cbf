/*
 * Reports the version of the assembly that contains this code and formats it with a small token
 * syntax. The tokens $m, $n, $b and $r are matched without regard to case and become the major,
 * minor, build and revision numbers; all other text passes through unchanged. The named properties
 * are fixed format strings sent to the same formatter. Because the class implements IFormattable,
 * composite format strings such as {0:$m.$n} work too.
 */
using System;
using System.Reflection;
using System.Resources;
using System.Text.RegularExpressions;


namespace Telerik.RadInputUtils
{
	public class ControlVersion : IFormattable
	{
		Version assemblyVersion = null;

		public ControlVersion()
		{
			// GetExecutingAssembly returns the assembly that holds this class, not the caller's,
			// so every instance reports the control library's own version.
			Assembly executingAssembly = Assembly.GetExecutingAssembly();
			assemblyVersion = executingAssembly.GetName().Version;
		}
		
		public string MajorMinor
		{
			get { return this.ToString("$m.$n");}
		}

		public string MajorMinorBuild
		{
			get { return this.ToString("$m.$n.$b");}
		}

		public string MajorMinorAsUrl
		{
			get { return this.ToString("$m_$n");}
		}

		public string MajorMinorBuildAsUrl
		{
			get { return this.ToString("$m_$n_$b");}
		}

		Regex _regex = new Regex("(\\$[mnbr])", RegexOptions.IgnoreCase);

		public override string ToString()
		{
			return this.ToString("$m.$n.$b.$r", null);
		}

		public string ToString(string format)
		{
			return this.ToString(format, null);
		}
		public string ToString(string format, IFormatProvider formatProvider)
		{
			return _regex.Replace(format, new MatchEvaluator(this.MatchEval));
		}

		private string MatchEval(Match m)
		{
			switch(m.Value.ToLower())
			{
				case "$m":
					return assemblyVersion.Major.ToString();
				case "$n":
					return assemblyVersion.Minor.ToString();
				case "$b":
					return assemblyVersion.Build.ToString();
				case "$r":
					return assemblyVersion.Revision.ToString();
			}

			return m.Value;
		}
	}
}
