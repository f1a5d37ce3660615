/*
 * ResMgr chooses one resource table in its static constructor: the large table when DpiProcessor
 * reports scaling, the normal one otherwise. Every later read of Table returns that same instance.
 */
using Zenvitor.AudioRecorder.Resource;

namespace Zenvitor.AudioRecorder.Resource
{
    class ResMgr
    {
        public static IResTable Table
        {
            get
            {
                return table;
            }
        }

        static ResMgr()
        {
            if (Processors.DpiProcessor.Scaled)
                table = new Resource.LargeCustomResTable();
            else
                table = new Resource.NormalCustomResTable();
        }

        static IResTable table;
    }
}
