using System.Text.RegularExpressions;

namespace Relativity.Services.DataContracts.DTOs.MetricsCollection
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Contains a list of wildcard patterns that are used to evaluate against Metric
    /// Bucket values to determine if a metric should be whitelisted or not
    /// </summary>
    public class MetricsRegulator
    {
        /// <summary>
        /// Buckets starting with these prefixes pass whatever the patterns say. The check is
        /// case-sensitive, unlike the patterns.
        /// </summary>
        private const string _BILLING = "Billing.";
        private const string _REQUIRED = "Required.";

        // Regex snippet that represents an escaped wildcard that is not itself escaped.
        private const string _UNESCAPED_WILDCARD_REGEX = @"(?<!((^|[^\\])(\\\\\\\\)*\\\\))\\\*";

        /// <summary>
        /// Finds an escaped "*" in Regex.Escape output that is not itself escaped, so only literal
        /// wildcards become ".*". A pattern "\*" written to mean a literal star stays literal.
        /// </summary>
        private static readonly Regex _unescapedWildcardRegex = new Regex(_UNESCAPED_WILDCARD_REGEX, RegexOptions.Compiled);

        // An escaped backslash followed by an escaped "*" or "\" in Regex.Escape output.
        private static readonly Regex _patternEscapeRegex = new Regex(@"\\\\(\\[\\*])", RegexOptions.Compiled);

        private List<string> _patterns;

        /// <summary>
        /// Gets or sets a list of wildcard patterns to be evaluated against each Metric
        /// Bucket value
        /// </summary>
        /// <remarks>
        /// Typically this will be set with a retrieved configuration value
        /// </remarks>
        public IList<string> Patterns
        {
            // A read-only view, so callers must assign a new list for the compiled regexes to stay
            // in step with the patterns.
            get => _patterns.AsReadOnly();
            set
            {
                // A null value becomes an empty list, which lets no bucket through except the
                // always-passed prefixes. The list is copied so later edits by the caller have no
                // effect.
                _patterns = (value ?? new List<string>()).ToList();
                // Patterns are recompiled whenever the list is replaced. The three result caches
                // are not cleared, so buckets seen earlier keep their old answer.
                Regexes = ConvertPatternsToRegexes(_patterns);
            }
        }

        /// <summary>
        /// Gets or sets a cache of Metric Bucket values that start with a prefix that is
        /// always whitelisted
        /// </summary>
        /// <remarks>
        /// If someone adds a pattern to the patterns list, they may also want to reset the
        /// stored dictionaries as well
        /// </remarks>
        internal ConcurrentDictionary<string, byte> MatchedAlwaysWhiteList { get; set; }

        /// <summary>
        /// Gets or sets a cache of Metric Bucket values that have matched a pattern in the
        /// Patterns collection from the beginning to the end
        /// </summary>
        /// <remarks>
        /// If someone adds a pattern to the patterns list, they may also want to reset the
        /// stored dictionaries as well
        /// </remarks>
        internal ConcurrentDictionary<string, byte> MatchedWhiteList { get; set; }

        /// <summary>
        /// Gets or sets a cache of Metric Bucket values that have not matched a pattern in the
        /// Patterns collection from the beginning to the end
        /// </summary>
        /// 
        /// <remarks>
        /// If someone adds a pattern to the patterns list, they may also want to reset the
        /// stored dictionaries as well
        /// </remarks>
        internal ConcurrentDictionary<string, byte>
            MatchedNotAlwaysWhitelistAndNotWhitelist { get; set; }

        /// <summary>
        /// Gets or sets the List of Regexes that represent the Patterns collection and is
        /// used to determine if a Metric should be whitelisted or not
        /// </summary>
        internal List<Regex> Regexes { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="MetricsRegulator"/> class.
        /// </summary>
        public MetricsRegulator()
            : this(new List<string>())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MetricsRegulator"/> class.
        /// </summary>
        /// <param name="patterns">List of wildcard Metric Bucket strings for determining if a
        /// Metric's Bucket value should be whitelisted</param>
        public MetricsRegulator(List<string> patterns)
        {
            // This must run before the caches are created; the setter only builds the regexes and
            // does not touch the caches.
            Patterns = patterns;

            MatchedAlwaysWhiteList = new ConcurrentDictionary<string, byte>();
            MatchedWhiteList = new ConcurrentDictionary<string, byte>();
            MatchedNotAlwaysWhitelistAndNotWhitelist = new ConcurrentDictionary<string, byte>();
        }

        private static Regex ConvertToRegex(string pattern)
        {
            var escapedPattern = Regex.Escape(pattern);
            var replaceWildcards = _unescapedWildcardRegex.Replace(escapedPattern, ".*");
            // The pattern's own escapes "\*" and "\\" become a literal star and a literal backslash.
            replaceWildcards = _patternEscapeRegex.Replace(replaceWildcards, "$1");
            // Anchored at both ends, so a pattern must match the whole bucket. For example,
            // "App.*" matches "app.Load" through IgnoreCase, but "X.App.Load" does not match.
            var finalPattern = $"^{replaceWildcards}$";

            return new Regex(
                finalPattern,
                RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }

        private static List<Regex> ConvertPatternsToRegexes(List<string> patterns)
        {
            return patterns.Select(ConvertToRegex).ToList();
        }

        /// <summary>
        /// Determines if the given Metric Bucket matches a given pattern or not
        /// </summary>
        /// <param name="bucket">The Bucket of a Metric</param>
        /// <returns>True if the Bucket matches a configured pattern from the Patterns collection; otherwise false</returns>
        public bool IsWhiteListed(string bucket)
        {
            // A bucket is stored in at most one cache, so the order of these lookups does not
            // change the result. A null bucket throws here.
            if (MatchedAlwaysWhiteList.ContainsKey(bucket) || MatchedWhiteList.ContainsKey(bucket))
            {
                return true;
            }

            if (MatchedNotAlwaysWhitelistAndNotWhitelist.ContainsKey(bucket))
            {
                return false;
            }

            // if we haven't processed this bucket before, then we can evaluate
            // it against the pattern to determine where to store the result
            if (bucket.StartsWith(_BILLING) || bucket.StartsWith(_REQUIRED))
            {
                // A race may evaluate the same bucket twice; GetOrAdd makes both results settle to
                // one entry.
                MatchedAlwaysWhiteList.GetOrAdd(bucket, 0);
                return true;
            }

            // Any single matching pattern is enough. With no patterns, only the always-passed
            // prefixes go through.
            var pass = Regexes.Any(regex => regex.IsMatch(bucket));

            if (pass)
            {
                MatchedWhiteList.GetOrAdd(bucket, 0);
                return true;
            }

            MatchedNotAlwaysWhitelistAndNotWhitelist.GetOrAdd(bucket, default(byte));
            return false;
        }
    }
}
