/*
 * Declares shared data contracts. IPlayItemHolder exposes the current, previous and next play
 * items, which SpecialPlayItem names. ITrack carries an ID, a related object ID and an IDChanged
 * event. TrackStatus lists recording and identification states. TrackInfoMask selects which track
 * fields apply.
 */
using System;
using Zenvitor.iTunes;
using Zenvitor.AudioRecorder.Data;

namespace Zenvitor.AudioRecorder.Data
{
    public interface IPlayItemHolder
    {
        IPlayItem CurrentPlayItem
        {
            get;
        }

        IPlayItem PreviousPlayItem
        {
            get;
        }

        IPlayItem NextPlayItem
        {
            get;
        }

        /// <summary>
        /// Every item of the list in its order, for the play modes that go past the neighbours.
        /// </summary>
        IPlayItem[] PlayItems
        {
            get;
        }
    }

    public enum SpecialPlayItem
    {
        Current,
        Previous,
        Next,
    }

    public interface ITrack
    {
        string ID { get; }
        string RelatedObjectID { get; }
        event EventHandler IDChanged;
    }

    public enum TrackStatus
    {
        None,
        Recording,      //正在接收并写入文件中、显示状态为正在录音
        Paused,         //录音暂停中，json中保存的状态
        Done,           //录音完成，播放器可播放，可被加入播放列表
        Failed,         //录音失败
        Identifying,    //正在试图识别中
        Waiting,        //识别等待，该状态下不再检查信息，包括赛狐接口超过访问次数每小时、识别超过次数
    }

    /// <summary>
    /// All (0x1ff) is the OR of the nine single-bit flags from 0x1 to 0x100; Name | Duration is
    /// 0x3.
    /// </summary>
    [Flags]
    public enum TrackInfoMask
    {
        None = 0,
        Name = 0x1,
        Duration = 0x2,
        Size = 0x4,
        Date = 0x8,
        Aritist = 0x10,
        Album = 0x20,
        Year = 0x40,
        Status = 0x80,
        Process = 0x100,
        All = 0x1ff,
    }   
}
