/*
 * Product identity, by edition (App.ProductID): the visible name, the copyright and the identity
 * used in folder names. Added for the program (Zenvitor.AudioRecorder's App).
 */
using System;

namespace Zenvitor.CommUtilities.Native.Common
{
    public enum enumProductID
    {
        AudioRecorder = 1,
        AceRecordAudio = 2,
        LorroTraSoundRecorder = 3,
    }

    public class Product
    {
        public string Name { get; set; }

        public string CopyRight { get; set; }
    }

    public static class ProductService
    {
        /// <summary>
        /// Name and copyright of the edition. The brand of an edition is fixed; language, channel
        /// and extra do not change them.
        /// </summary>
        public static Product GetProductInfo(int productId, string lang, string appType, string extra)
        {
            switch ((enumProductID)productId)
            {
                case enumProductID.AceRecordAudio:
                    return new Product { Name = "Ace Record Audio", CopyRight = "Copyright © 2018 VelreDex" };
                case enumProductID.LorroTraSoundRecorder:
                    return new Product { Name = "LorroTra Sound Recorder", CopyRight = "Copyright © 2018 LorroTra" };
                default:
                    return new Product { Name = "Zenvitor Streaming Audio Recorder", CopyRight = "Copyright © 2018 Zenvitor" };
            }
        }

        /// <summary>
        /// The identity of the edition, used in folder names, so it holds no spaces.
        /// </summary>
        public static string GetCommProductIdentify(int productId)
        {
            switch ((enumProductID)productId)
            {
                case enumProductID.AceRecordAudio:
                    return "AceRecordAudio";
                case enumProductID.LorroTraSoundRecorder:
                    return "LorroTraSoundRecorder";
                default:
                    return "StreamingAudioRecorder";
            }
        }
    }
}
