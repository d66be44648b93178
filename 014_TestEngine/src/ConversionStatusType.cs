/*
 * Lists the states a conversion can report: a general outcome (pending, converting, converted,
 * failed and others), then stage-by-stage states for commercial scanning, commercial removal and
 * DVRMS splitting.
 */
namespace TestEngine
{
    public enum ConversionStatusType
    {
        /// <summary>
        /// None is value 0, so it is the default for an unset field.
        /// </summary>
        None,
        Aborted,
        Converted,
        Converting,
        Failed,
        Pending,
        Skipped,
        PartiallyDone,
        ScanningCommercials,
        ScanningCommercialsCompleted,
        ScanningCommercialsFailed,
        CommercialsFound,
        CommercialsNotFound,
        RemovingCommercials,
        RemovingCommercialFailed,
        RemovingCommercialsCompleted,
        SplittingDVRMS,
        SplittingDVRMSCompleted,
        SplittingDVRMSFailed
    }
}
