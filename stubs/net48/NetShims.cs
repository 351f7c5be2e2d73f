// Stand-ins for small .NET 5-9 members that net48 and Mono lack and that neither Polyfill nor PolySharp fills:
// Application.SystemColorMode / Application.SetColorMode / SystemColorMode (.NET 9; this platform is always
// in the classic light mode), Control.InvokeAsync (.NET 9), nint.Zero (.NET 7) and
// string.Replace(string, string, StringComparison) (.NET Core 2.0). Added through C# 14 extension blocks.
using System.Text;

namespace System.Windows.Forms
{
    /// <summary>Colour mode of Windows Forms applications (.NET 9).</summary>
    public enum SystemColorMode
    {
        Classic = 0,
        System = 1,
        Dark = 2,
    }

    public static class NetShimExtensions
    {
        extension(Application)
        {
            /// <summary>The colour mode the system uses; under Mono always <see cref="SystemColorMode.Classic"/>.</summary>
            public static SystemColorMode SystemColorMode => SystemColorMode.Classic;

            /// <summary>Mono's Windows Forms has no dark mode, so the classic colours stay.</summary>
            public static void SetColorMode(SystemColorMode systemColorMode) { }
        }

        extension(Control control)
        {
            /// <summary>Runs <paramref name="callback"/> on the control's thread after the current message (BeginInvoke).</summary>
            public Task InvokeAsync(Action callback)
            {
                var completion = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
                control.BeginInvoke(new Action(() =>
                {
                    try
                    {
                        callback();
                        completion.SetResult(true);
                    }
                    catch (Exception ex)
                    {
                        completion.SetException(ex);
                    }
                }));
                return completion.Task;
            }

            /// <summary>Runs <paramref name="callback"/> on the control's thread and hands back its result.</summary>
            public Task<T> InvokeAsync<T>(Func<T> callback)
            {
                var completion = new TaskCompletionSource<T>(TaskCreationOptions.RunContinuationsAsynchronously);
                control.BeginInvoke(new Action(() =>
                {
                    try
                    {
                        completion.SetResult(callback());
                    }
                    catch (Exception ex)
                    {
                        completion.SetException(ex);
                    }
                }));
                return completion.Task;
            }
        }
    }
}

namespace System
{
    public static class NetShimSystemExtensions
    {
        extension(nint)
        {
            public static nint Zero => IntPtr.Zero;
        }

        extension(string text)
        {
            /// <summary>Replaces every occurrence of <paramref name="oldValue"/>, compared as <paramref name="comparisonType"/> says.</summary>
            public string Replace(string oldValue, string? newValue, StringComparison comparisonType)
            {
                if (oldValue == null) throw new ArgumentNullException(nameof(oldValue));
                if (oldValue.Length == 0) throw new ArgumentException("String cannot be of zero length.", nameof(oldValue));
                var result = new StringBuilder(text.Length);
                int start = 0;
                int index;
                while ((index = text.IndexOf(oldValue, start, comparisonType)) >= 0)
                {
                    result.Append(text, start, index - start).Append(newValue);
                    start = index + oldValue.Length;
                }
                return result.Append(text, start, text.Length - start).ToString();
            }
        }
    }
}

namespace System.Text.RegularExpressions
{
    /// <summary>Stand-in for .NET 7's source-generator attribute; here the partial methods get hand-written bodies.</summary>
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property, AllowMultiple = false, Inherited = false)]
    internal sealed class GeneratedRegexAttribute : Attribute
    {
        public GeneratedRegexAttribute(string pattern) => Pattern = pattern;
        public GeneratedRegexAttribute(string pattern, RegexOptions options) : this(pattern) => Options = options;
        public GeneratedRegexAttribute(string pattern, RegexOptions options, int matchTimeoutMilliseconds) : this(pattern, options)
            => MatchTimeoutMilliseconds = matchTimeoutMilliseconds;
        public GeneratedRegexAttribute(string pattern, RegexOptions options, string cultureName) : this(pattern, options) => CultureName = cultureName;

        public string Pattern { get; }
        public RegexOptions Options { get; }
        public int MatchTimeoutMilliseconds { get; } = Timeout.Infinite;
        public string CultureName { get; } = string.Empty;
    }
}
