/*
 * Gives typed access to embedded resources, meaning strings and a bitmap, through a
 * ResourceManager that is built on first use and then cached. Each resource key, and the manager's
 * base name, is read from StringResources.ResourceStrings by number instead of being written
 * inline. Every lookup passes resourceCulture, so whatever Culture is set to decides which
 * localized variant is returned.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;
using TestEngine;

namespace Properties
{
    [StandardModule, DebuggerNonUserCode, GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), HideModuleName]
    internal sealed class LocalizedResources
    {
        /// <summary>
        /// Stays null until ResourceStore is first read, then holds the same manager for all later
        /// lookups.
        /// </summary>
        private static ResourceManager resourceMan;

        /// <summary>
        /// Null by default, and a null culture makes ResourceManager use the current UI culture.
        /// </summary>
        private static CultureInfo resourceCulture;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceStore
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    // The base name is resolved against this assembly's embedded resources.
                    ResourceManager o = new ResourceManager(StringResources.ResourceStrings.GetString(31940), typeof(LocalizedResources).Assembly);
                    resourceMan = o;
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return resourceCulture;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // Affects every later lookup but leaves the cached manager as it is.
                resourceCulture = value;
            }
        }

        internal static string DefaultText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // ResourceManager.GetString returns null when no resource has this key.
                return ResourceStore.GetString(StringResources.ResourceStrings.GetString(12472), resourceCulture);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining), SpecialName]
        internal static Bitmap LoadImage()
        {
            // The cast throws InvalidCastException if the stored object is not a Bitmap, while a
            // missing resource gives null.
            object o = RuntimeHelpers.GetObjectValue(ResourceStore.GetObject(StringResources.ResourceStrings.GetString(31984), resourceCulture));
            return (Bitmap)o;
        }

        internal static string StatusText
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return ResourceStore.GetString(StringResources.ResourceStrings.GetString(12482), resourceCulture);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining), SpecialName]
        internal static string GetStepScript()
        {
            // The step script is stored as a plain string resource and is looked up in the current
            // culture like the other entries.
            return ResourceStore.GetString(StringResources.ResourceStrings.GetString(32018), resourceCulture);
        }
    }
}
