/*
 * Picks a file-type label for a media file from its extension. For one group of extensions it also
 * looks at the file's media types through DirectShow. DetectFileType lowercases the extension and
 * checks it, in a fixed order, against lists of resource strings through MatchesAny. The first
 * list that matches decides whether the label is the extension itself, a fixed resource string, or
 * the result of a helper. For the probed group, DetectMpegType reads the subtypes held by
 * MediaInfoServices. When that is null, it builds a filter graph through CanRenderFile and
 * InspectGraphPins and inspects the output pins of the filter fed by the source filter.
 * ReleaseGraph and ReleaseGraphObjects release the COM objects created and null each reference, so
 * later calls skip it.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using DirectShowLib;
using Microsoft.VisualBasic;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Returns true when a label was assigned or a helper accepted the file. Returns false for
        /// an extension in no list, a refused probe or any exception. On the paths that return
        /// false directly, this method leaves fileType unchanged.
        /// </summary>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static bool DetectFileType(string filePath, ref string fileType)
        {
            // Passed by reference to the helpers. Each helper block returns !handled || detected,
            // so a helper that leaves handled false makes the result true whatever it detected.
            bool handled = false;
            try
            {
                // A null path makes this constructor throw, and an empty or malformed path can
                // too. The catch below turns that into false.
                FileInfo fileInfo = new FileInfo(filePath);

                // Extension includes the leading dot, so removing one character leaves the bare
                // extension; "a.Abc" gives "Abc". For a file with no extension, Extension is empty
                // and Remove(0, 1) throws, so the method returns false.
                string extension = fileInfo.Extension.Remove(0, 1);

                // Only the lowercased key is compared, and the original-case extension is what
                // gets stored in fileType. Because MatchesAny compares ordinally, a list entry
                // matches only if its resource string is itself lowercase.
                string key = extension.ToLower(CultureInfo.InvariantCulture);

                // The checks run top to bottom and the first match returns. A key that appears in
                // two lists only ever reaches the earlier block.
                if (MatchesAny(key, 11044, 23288, 23300, 23310))
                {
                    return TryMatchAviCodec(filePath, ref fileType, extension);
                }

                // Sets the same fixed resource label that DetectMpegType assigns for MPEG-1
                // subtypes.
                if (MatchesAny(key, 23318))
                {
                    fileType = StringResources.ResourceStrings.ibDlAA8CF5(20954);
                    return true;
                }

                // These extensions are probed only when AllowFallbackProbe is set. Otherwise the
                // method returns false and fileType is not written.
                if (MatchesAny(key, 10066, 10056, 22304, 23328, 23338, 23348, 23358, 23368, 23380))
                {
                    if (AllowFallbackProbe)
                    {
                        return DetectMpegType(filePath, ref fileType);
                    }

                    return false;
                }

                if (MatchesAny(key, 23390))
                {
                    bool detected = TryMatchPcmAudio(ref fileType, extension, ref handled);
                    // Example: handled true and detected false gives false; handled false gives
                    // true even when detected is false.
                    return !handled || detected;
                }

                if (MatchesAny(key, 23400))
                {
                    bool detected = TryMatchAc3Audio(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                // This block and several below it store the extension with its original casing and
                // report success, with no probing.
                if (MatchesAny(key, 23410, 8292, 10684))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23420))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23428, 23440))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23452))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 10558, 10568, 10548, 8512))
                {
                    bool detected = TryMatchAsfVideo(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 21718))
                {
                    bool detected = TryMatchFileHeader(filePath, ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 23042, 23462, 23034, 23050))
                {
                    bool detected = TryMatchMediaFormat(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 10650))
                {
                    bool detected = TryMatchAudioCodec(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 10640))
                {
                    bool detected = TryMatchGeneralCodec(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 23474, 23484))
                {
                    bool detected = TryMatchAudioCodecAlias(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 23494, 19048, 8502))
                {
                    bool detected = TryResolveVideoFamily(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 10280, 10290, 10300))
                {
                    bool detected = TryResolveVideoFamilyDirect(ref fileType, extension, ref handled);
                    return !handled || detected;
                }

                if (MatchesAny(key, 10868))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 10630))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23506))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23516, 23526, 23536))
                {
                    fileType = extension;
                    return true;
                }

                if (MatchesAny(key, 23546))
                {
                    fileType = extension;
                    return true;
                }

                // No list matched the extension.
                return false;
            }
            catch (Exception)
            {
                // Covers failures from the extension handling, the resource lookups and every
                // helper call above.
                return false;
            }
        }

        /// <summary>
        /// Resolves each id through the resource lookup on every call and compares it ordinally
        /// with value. Stops at the first equal string; an empty id list returns false.
        /// </summary>
        private static bool MatchesAny(string value, params int[] resourceIds)
        {
            foreach (int resourceId in resourceIds)
            {
                if (string.Equals(value, StringResources.ResourceStrings.ibDlAA8CF5(resourceId), StringComparison.Ordinal))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Prefers the media types already held by MediaInfoServices. MPEG-1 subtypes are checked
        /// before MPEG-2, so MPEG-1 audio with MPEG-2 video gets the MPEG-1 label. Without
        /// MediaInfoServices it falls back to building a graph and never returns false on that
        /// path.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static bool DetectMpegType(string filePath, ref string fileType)
        {
            if (!Information.IsNothing(MediaInfoServices))
            {
                // The non-short-circuit | evaluates every comparison, so both AudioAMMediaType and
                // VideoAMMediaType are always read. An exception here reaches DetectFileType's
                // catch, which returns false.
                if (MediaInfoServices.AudioAMMediaType.subType == MediaSubType.MPEG1Audio | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.MPEG1Video | MediaInfoServices.AudioAMMediaType.subType == MediaSubType.MPEG1AudioPayload | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.MPEG1Packet | MediaInfoServices.AudioAMMediaType.subType == MediaSubType.MPEG1AudioPayload | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.MPEG1System | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.MPEG1SystemStream | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.MPEG1VideoCD)
                {
                    fileType = StringResources.ResourceStrings.ibDlAA8CF5(20954);
                    return true;
                }

                if (MediaInfoServices.AudioAMMediaType.subType == MediaSubType.Mpeg2Audio | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Mpeg2Video | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Mpeg2TransportStride | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Mpeg2Transport | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Mpeg2Program | MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Mpeg2Data)
                {
                    fileType = StringResources.ResourceStrings.ibDlAA8CF5(21102);
                    return true;
                }

                // MediaInfoServices is present but matched neither group, so no label is set.
                return false;
            }

            // True here means the graph rendered and a connected output pin downstream of the
            // source carries a type that IsMpeg2MediaType accepts.
            if (CanRenderFile(filePath))
            {
                fileType = StringResources.ResourceStrings.ibDlAA8CF5(21102);
                return true;
            }

            // A file whose graph probe fails still gets this fallback label, and the result is
            // true.
            fileType = StringResources.ResourceStrings.ibDlAA8CF5(22088);
            return true;
        }

        /// <summary>
        /// Passes the default selector, so InspectGraphPins takes its graph-building branch rather
        /// than CheckMpegFormat.
        /// </summary>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static bool CanRenderFile(string filePath)
        {
            return InspectGraphPins(filePath, default(GlobalsMod.InfoKindSelector));
        }

        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static bool InspectGraphPins(string filePath, GlobalsMod.InfoKindSelector kind)
        {
            bool found = false;
            // The default selector builds a DirectShow graph; any other value delegates to
            // CheckMpegFormat, which sets found by reference.
            if (kind == default(GlobalsMod.InfoKindSelector))
            {
                int filterCount;
                IBaseFilter[] filters;
                IEnumFilters filterEnum;
                IGraphBuilder graph = null;
                filterEnum = null;
                PinDirection direction;
                AMMediaType mediaType;
                IEnumPins pinEnum = null;
                IPin sourcePin = null;
                IPin connectedPin = null;
                IPin downstreamPin = null;
                PinInfo pinInfo = default(PinInfo);
                // Next is later asked for at most 10 pins and 30 filters. Only that many are
                // examined, and slots Next does not fill stay null.
                IPin[] pins = new IPin[11];
                direction = PinDirection.Output;
                // Allocated up front, then freed and set to null after each inspected pin. The
                // loop re-creates it when the next output pin needs it.
                mediaType = new AMMediaType();
                filters = new IBaseFilter[31];
                try
                {
                    try
                    {
                        // RenderFile adds a source filter for the path and connects whatever
                        // filters are needed to play it.
                        graph = (IGraphBuilder) new FilterGraph();

                        // LastHResult is shared state. Every COM call below overwrites it, so
                        // after return it holds the last HRESULT seen, and a negative value means
                        // failure.
                        LastHResult = graph.RenderFile(filePath, null);

                        // Logs the outcome of RenderFile with its DirectShow error text, whether
                        // it succeeded or failed.
                        WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.ibDlAA8CF5(23556), StringResources.ResourceStrings.ibDlAA8CF5(3220), DsError.GetErrorText(LastHResult)));

                        if (LastHResult < 0)
                        {
                            try
                            {
                                // FinalReleaseComObject drops every runtime reference at once.
                                // Nulling graph afterwards makes the finally block skip it.
                                Marshal.FinalReleaseComObject(graph);

                                graph = null;
                            }
                            catch (Exception)
                            {
                            }

                            return false;
                        }

                        LastHResult = graph.EnumFilters(out filterEnum);

                        if (LastHResult < 0)
                        {
                            return false;
                        }

                        // filterCount reports how many of the requested 30 entries were actually
                        // filled, and the loop below uses only those.
                        LastHResult = filterEnum.Next(30, filters, out filterCount);

                        if (LastHResult < 0)
                        {
                            return false;
                        }

                        FilterInfo filterInfo = default(FilterInfo);

                        for (int filterIndex = 0; filterIndex < filterCount; filterIndex++)
                        {
                            LastHResult = filters[filterIndex].QueryFilterInfo(out filterInfo);

                            if (LastHResult >= 0)
                            {
                                // The source filter is recognised by a filter name equal to the
                                // file path, compared case-insensitively. Filters with other names
                                // are passed over.
                                if (string.Compare(filterInfo.achName, filePath, true, CultureInfo.InvariantCulture) == 0)
                                {
                                    // Asks GetPin for an output pin of the source filter. A null
                                    // result means this filter is skipped and the search moves on.
                                    sourcePin = GetPin(filters[filterIndex], direction);

                                    if (sourcePin != null)
                                    {
                                        // Fails when the output pin is unconnected. The break then
                                        // leaves the filter loop and ReleaseGraph runs with found
                                        // still false.
                                        LastHResult = sourcePin.ConnectedTo(out connectedPin);

                                        if (LastHResult < 0)
                                        {
                                            break;
                                        }

                                        // pinInfo.filter is the downstream filter receiving the
                                        // source's output. The finally block releases it.
                                        LastHResult = connectedPin.QueryPinInfo(out pinInfo);

                                        if (LastHResult < 0)
                                        {
                                            return false;
                                        }

                                        // The result of this call is kept only to be released. The
                                        // pins actually inspected come from EnumPins on the same
                                        // filter.
                                        downstreamPin = GetPin(pinInfo.filter, direction);

                                        LastHResult = pinInfo.filter.EnumPins(out pinEnum);

                                        if (LastHResult < 0)
                                        {
                                            return false;
                                        }

                                        int pinCount;

                                        // Takes up to 10 pins of the downstream filter, both input
                                        // and output. Only output pins are tested below.
                                        LastHResult = pinEnum.Next(10, pins, out pinCount);

                                        if (LastHResult < 0)
                                        {
                                            return false;
                                        }

                                        for (int pinIndex = 0; pinIndex < pinCount; pinIndex++)
                                        {
                                            // Once one pin matches, the remaining pins are skipped
                                            // without inspection.
                                            if (!found)
                                            {
                                                PinDirection pinDirection;

                                                LastHResult = pins[pinIndex].QueryDirection(out pinDirection);

                                                if (LastHResult >= 0 && pinDirection == direction)
                                                {
                                                    if (mediaType == null)
                                                    {
                                                        mediaType = new AMMediaType();
                                                    }

                                                    // Unconnected pins fail here and are skipped, which
                                                    // leaves mediaType allocated for the next pin.
                                                    LastHResult = pins[pinIndex].ConnectionMediaType(mediaType);

                                                    if (LastHResult < 0)
                                                    {
                                                        continue;
                                                    }

                                                    // Example: a downstream filter with one input pin
                                                    // and an output pin whose subtype is Mpeg2Video sets
                                                    // found to true, and any later pins are ignored.
                                                    found = IsMpeg2MediaType(mediaType);

                                                    try
                                                    {
                                                        // Frees the format block the connection call
                                                        // allocated. Nulling the reference makes the next
                                                        // matching pin start with a fresh AMMediaType.
                                                        DsUtils.FreeAMMediaType(mediaType);

                                                        mediaType = null;
                                                    }
                                                    catch (Exception)
                                                    {
                                                        mediaType = null;
                                                    }
                                                }
                                            }
                                        }

                                        try
                                        {
                                            // Catches the case where the last pin tried failed
                                            // ConnectionMediaType, leaving a structure unfreed.
                                            // Any exception is swallowed and the reference is
                                            // nulled either way.
                                            DsUtils.FreeAMMediaType(mediaType);

                                            mediaType = null;
                                        }
                                        catch (Exception)
                                        {
                                            mediaType = null;
                                        }

                                        // Releases everything right after the first source filter
                                        // is handled. ReleaseGraph below then finds graph and
                                        // filterEnum already null.
                                        ReleaseGraphObjects(ref graph, ref filterEnum, ref pinEnum, ref sourcePin, ref downstreamPin);

                                        break;
                                    }
                                }
                            }
                        }

                        // Reached after the break above or when no filter carries the file's name.
                        // In the second case found is still false.
                        ReleaseGraph(ref graph, ref filterEnum);

                        return found;
                    }
                    catch (Exception ex)
                    {
                        // Any exception from the graph calls is logged with its message and
                        // reported as false.
                        WriteIntoLog(StringResources.ResourceStrings.ibDlAA8CF5(23680) + ex.Message);

                        found = false;

                        return found;
                    }
                }
                finally
                {
                    // Runs on every exit, including the early returns. Since released references
                    // are nulled, repeating the release here is harmless. The enumerated filters
                    // and pins, the connected pin and the downstream filter are released too.
                    foreach (object[] comObjects in new object[][] { filters, pins, new object[] { connectedPin, pinInfo.filter } })
                    {
                        // Each entry is released once; entries never filled stay null and are
                        // skipped. Failures are swallowed per object so the remaining objects are
                        // still released.
                        foreach (object comObject in comObjects)
                        {
                            try
                            {
                                if (comObject != null)
                                {
                                    Marshal.ReleaseComObject(comObject);
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }

                    // Catches objects left unreleased by the early returns; references nulled
                    // earlier are skipped.
                    ReleaseGraphObjects(ref graph, ref filterEnum, ref pinEnum, ref sourcePin, ref downstreamPin);
                }
            }
            else
            {
                // CheckMpegFormat sets found by reference instead of building a graph.
                CheckMpegFormat(filePath, ref found);
            }

            return found;
        }

        /// <summary>
        /// Accepts MPEG-2 audio or video subtypes, an MPEG-2 video format block, or a Dolby AC-3
        /// subtype. An AC-3 output pin therefore also counts as a match.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static bool IsMpeg2MediaType(AMMediaType mediaType)
        {
            if (mediaType.subType == MediaSubType.Mpeg2Audio)
            {
                return true;
            }

            if (mediaType.subType == MediaSubType.Mpeg2Video)
            {
                return true;
            }

            if (mediaType.formatType == FormatType.Mpeg2Video)
            {
                return true;
            }

            if (mediaType.subType == MediaSubType.DolbyAC3)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Releases the graph and then the filter enumerator, each in its own try. A failure on the
        /// graph still lets the enumerator be released.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void ReleaseGraph(ref IGraphBuilder graph, ref IEnumFilters filterEnum)
        {
            try
            {
                if (graph != null)
                {
                    // Keeps calling ReleaseComObject until the returned count reaches zero. Any
                    // exception this raises is swallowed by the surrounding catch.
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(graph) > 0);

                    graph = null;
                }
            }
            catch (Exception)
            {
            }

            try
            {
                if (filterEnum != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(filterEnum) > 0);

                    filterEnum = null;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Releases the downstream pin, graph, filter enumerator, pin enumerator and source pin, in
        /// that order. Each is in its own try so one failure does not stop the rest. Each reference
        /// is nulled once its count reaches zero.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void ReleaseGraphObjects(ref IGraphBuilder graph, ref IEnumFilters filterEnum, ref IEnumPins pinEnum, ref IPin sourcePin, ref IPin downstreamPin)
        {
            // If ReleaseComObject throws, the reference is not nulled, so a later call to this
            // method attempts the release again.
            try
            {
                if (downstreamPin != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(downstreamPin) > 0);

                    downstreamPin = null;
                }
            }
            catch (Exception)
            {
            }

            try
            {
                if (graph != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(graph) > 0);

                    graph = null;
                }
            }
            catch (Exception)
            {
            }

            try
            {
                if (filterEnum != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(filterEnum) > 0);

                    filterEnum = null;
                }
            }
            catch (Exception)
            {
            }

            try
            {
                if (pinEnum != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(pinEnum) > 0);

                    pinEnum = null;
                }
            }
            catch (Exception)
            {
            }

            try
            {
                if (sourcePin != null)
                {
                    do
                    {
                    }
                    while (Marshal.ReleaseComObject(sourcePin) > 0);

                    sourcePin = null;
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
