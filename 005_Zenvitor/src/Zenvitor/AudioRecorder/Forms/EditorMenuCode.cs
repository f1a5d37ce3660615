/*
 * EditorMenuCode gives one identifier to each editor menu command, grouped by File, Edit, Tool,
 * Zoom and Help menu. Values are implicit, counting up from UNKNOWN at 0. Inserting or reordering
 * members therefore shifts the number of every later command, and any stored or compared numeric
 * codes shift with them.
 */
using Zenvitor.AudioRecorder.Utilities;
using System.Windows.Forms;
using Zenvitor.AudioEditor;
using Zenvitor.AudioEditor.EventArguments;
using Zenvitor.AudioRecorder.Processors;
using Zenvitor.AudioRecorder.Controls;

namespace Zenvitor.AudioRecorder.Forms
{
    public enum EditorMenuCode
    {
        //未知Unknown
        UNKNOWN,

        //文件File Menu
        FILE_LOAD,
        FILE_SAVE_AS,
        FILE_CLOSE,

        //编辑Edit Menu
        EDIT_CUT,
        EDIT_COPY,
        EDIT_PASTE_APPEND,
        EDIT_PASTE_INSERT,		//粘贴内插
        EDIT_PASTE_MIX,			//粘贴混音
        EDIT_DELETE_SELECT,		//删除选区
        EDIT_REDUCE_TO_SELECT,	//裁剪选区
        EDIT_SELECT_ALL,	    //全部选择
        EDIT_INVERT_SELECT,		//反向选择

        //TOOL
        TOOL_INSERT_SILENCE,		//插入静音
        TOOL_APPEND_SOUND_FILE,		//追加声音文件
        TOOL_INSERT_SOUND_FILE,		//内插声音文件
        TOOL_MIX_SOUND_FILE,		//混音声音文件
        TOOL_OVERWRITE_WITH_SOUND_FILE,	//声音文件覆盖

        //缩放Zoom Menu
        ZOOM_TO_SELECT,		  //选中区放大
        ZOOM_TO_FULL_WAVE,    //整个波形
        ZOOM_IN,			  //放大
        ZOOM_OUT,			  //缩小

        //帮助Help
        HELP_HOW_TO_USE,//How to use
        HELP_SUPPORT,//Support
        HELP_ABOUT,//About
    }
}
