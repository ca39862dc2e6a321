/*
 * A list of HokenTxtElem entries that adds no members of its own.
 */
using System.Collections.Generic;

/**
 *適用記録ファイル(HokenKijyun_20???.txt)
 */
namespace SBAddCmt {
	public class HokenTxt : List<HokenTxtElem> {
	}
}
