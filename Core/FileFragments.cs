/*
 * Wraps an unmanaged FileFragmentsStruct pointer and reads its leading field.
 */
namespace HDDObserver.Implementation.DF
{
    public class FileFragments
    {
        public unsafe FileFragments(FileFragmentsStruct* list)
        {
            nativeList = list;
        }

        public unsafe ulong Lcn
        {
            // Reads the first eight bytes as signed, so -1 becomes ulong.MaxValue.
            get { return (ulong) *(long*) nativeList; }
        }

        public unsafe void* nativeList;
    }
}
