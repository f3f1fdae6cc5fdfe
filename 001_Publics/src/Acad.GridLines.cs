/*
 * Reads a named bed's grid dimension lines from a CAD selection set and turns them into sorted
 * coordinate lists. Each method gets the selection set through LookupValue, keeps the start X of
 * near-vertical lines and the start Y of every other line, sorts both lists, merges close values
 * and pads short lists. PickFloorData also reads text labels into two strings, and can delete
 * polylines and matched labels. Both methods write the shared PolylineEntity field, and
 * PickFloorData also writes currentEntity. Any exception ends a method early and returns what was
 * collected up to that point.
 */
namespace Publics {
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Text;
	using System.Web.Script.Serialization;
	using System.Management;
	using System.Runtime.CompilerServices;
	using System.Security.Cryptography;
	using System.Speech.Synthesis;
	using System.Text.RegularExpressions;
	using ToCAD;
	/// <summary>
	/// 与CAD交互的部分
	/// </summary>
	public partial class Acad:Methods {
        /// <summary>
        /// 提取双箱板合同配置文件的网格标注线
        /// </summary>
        /// <param name="tc">台床的前台名称</param>
        /// <param name="gldyxt">过滤掉一样宽度的</param>
        /// <returns>返回网格标注线文本数组</returns>
		[MethodImpl(MethodImplOptions.NoInlining)] public ArrayList shuangxiangbanzhizuoxian(string tc,int gldyxt){
			// Filled with the X list and then the Y list; the empty catch returns it as far as it
			// got.
			ArrayList fhsj=new ArrayList();
			try{
				List<double> yxzb=new List<double>();
				List<double> zyzb=new List<double>();
				TryPlay(LookupStrings.ResourceStrings.GetString(11284));
				SelectionSet kseldd=(SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(11304),tc);
				int ss=Convert.ToInt32(GetSelectionCount(kseldd));
				if(0<ss){
					TryPlay(LookupStrings.ResourceStrings.GetString(11316));
					for(int i=0;i<ss;i++){
						if((string)GetObjectName(GetSelectionItem(kseldd,i))=="AcDbLine"){
							PolylineEntity=(Entity)GetSelectionItem(kseldd,i);
							// Angles above π are folded back by π, so a line and its reverse give
							// the same value. The range 1.5 to 1.6 brackets π/2 (about 1.5708), so
							// only near-vertical lines add their start X, and every other line
							// adds its start Y.
							double lineAngle=Convert.ToDouble(GetAngle(PolylineEntity))>Math.PI?Convert.ToDouble(GetAngle(PolylineEntity))-Math.PI:Convert.ToDouble(GetAngle(PolylineEntity));
							if(lineAngle>1.5 && lineAngle<1.6){
								yxzb.Add(((double[])GetStartPoint(PolylineEntity))[0]);
							}else{
								zyzb.Add(((double[])GetStartPoint(PolylineEntity))[1]);
							}
						}//如果是line
					}//for
					zyzb.Sort();
					yxzb.Sort();
					List<double> yxzb2=new List<double>();
					yxzb2.Add(yxzb[0]);
					// Keeps a value only if it lies more than gldyxt above the last kept one. With
					// gldyxt=10, the sorted values [0,5,12,30] become [0,12,30].
					for(int j=1;j<yxzb.Count;j++){
						if(yxzb[j]>yxzb2[yxzb2.Count-1]+gldyxt){
							yxzb2.Add(yxzb[j]);
						}//if
					}//for
					if(yxzb2.Count<4 && yxzb2.Count>1){
							if(yxzb2.Count==2 && yxzb2[1]-yxzb2[0]>300){
								yxzb2.Insert(1,yxzb2[1]-100);
								yxzb2.Insert(1,yxzb2[0]+100);
							}else if(yxzb2.Count==3){
								// With three lines, the new line goes 100 inside the wider gap:
								// [0,800,1000] has gaps 800 and 200, so it becomes
								// [0,100,800,1000].
								if(yxzb2[1]-yxzb2[0]>yxzb2[2]-yxzb2[1]){
									yxzb2.Insert(1,yxzb2[0]+100);
								}else{
									yxzb2.Insert(2,yxzb2[2]-100);
								}
							}
					}
					AddToList(fhsj,yxzb2);
					// The Y values go through the same merge and padding as the X values.
					List<double> zyzb2=new List<double>();
					zyzb2.Add(zyzb[0]);
					for(int j=1;j<zyzb.Count;j++){
						if(zyzb[j]>zyzb2[zyzb2.Count-1]+gldyxt){
							zyzb2.Add(zyzb[j]);
						}//if
					}//for
					if(zyzb2.Count<4 && zyzb2.Count>1){
							if(zyzb2.Count==2 && zyzb2[1]-zyzb2[0]>300){
								zyzb2.Insert(1,zyzb2[1]-100);
								zyzb2.Insert(1,zyzb2[0]+100);
							}else if(zyzb2.Count==3){
								if(zyzb2[1]-zyzb2[0]>zyzb2[2]-zyzb2[1]){
									zyzb2.Insert(1,zyzb2[0]+100);
								}else{
									zyzb2.Insert(2,zyzb2[2]-100);
								}
							}
					}
					AddToList(fhsj,zyzb2);
				}//数量大于0
			}catch{}
			return fhsj;
		}//Function
        /// <summary>
        /// 得到一个台床的标注线
        /// </summary>
        /// <param name="tc">台床名称</param>
        /// <param name="wzmpj">位置名称</param>
        /// <param name="has_zdybh">预设值字典</param>
        /// <param name="sfsc">是否删除</param>
        /// <returns>正则表达式解析的标注线</returns>
		[MethodImpl(MethodImplOptions.NoInlining)] public ArrayList PickFloorData(string tc,string wzmpj,Hashtable has_zdybh,int gldyxt,bool sfsc) {
			// The X list, the Y list, yx and zy are added in that order.
			ArrayList fhsj = new ArrayList();
			try{
				List<double> yxzb=new List<double>();
				List<double> zyzb=new List<double>();
				string yx="";
				string zy="";
				TryPlay(LookupStrings.ResourceStrings.GetString(11348));
				SelectionSet kseldd=(SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(11368),tc);
				int ss=Convert.ToInt32(GetSelectionCount(kseldd));
				if(0<ss){
					TryPlay(LookupStrings.ResourceStrings.GetString(11424));
					for(int i=0;i<ss;i++){
						 if((string)GetObjectName(GetSelectionItem(kseldd,i))=="AcDbPolyline"|| (string)GetObjectName(GetSelectionItem(kseldd,i))=="AcDb2dPolyline") {
							  // Polylines are deleted only when sfsc is set and are never
							  // read.
							  if(sfsc){DeleteEntity(GetSelectionItem(kseldd,i));}
						 }else if((string)GetObjectName(GetSelectionItem(kseldd,i))=="AcDbText"){
							currentEntity=(ToCAD.Entity)GetSelectionItem(kseldd,i);
							string dmLabel1val = (string)TrimString(GetTextString(currentEntity));
							dmLabel1val = ComposeFileName(dmLabel1val,GlobalSetup.LevelOneMark,GlobalSetup.LevelTwoMark,GlobalSetup.LevelThreeMark,GlobalSetup.LevelFourMark);
							 string expres=LookupStrings.ResourceStrings.GetString(11506);
							 Match macs;
							if(RegexIsMatch(dmLabel1val,expres)){
							 macs=Regex.Match(dmLabel1val,expres);
							 // A matching label is rebuilt from three named regex groups joined
							 // with a fixed separator. The group names and the separator come from
							 // resource strings.
							 dmLabel1val=macs.Groups[LookupStrings.ResourceStrings.GetString(11670)].Value+macs.Groups[LookupStrings.ResourceStrings.GetString(11676)].Value+
							 LookupStrings.ResourceStrings.GetString(11682)+macs.Groups[LookupStrings.ResourceStrings.GetString(11688)].Value;
							
							 // A rotation below 0.785 (about π/4) or above 5.5 counts as
							 // near-horizontal. The first such label fills yx and later ones
							 // overwrite zy. Labels at any other rotation go to zy.
							 if(Convert.ToDouble(GetRotation(currentEntity))<0.785||Convert.ToDouble(GetRotation(currentEntity))>5.5){if(AreStringsEqual(yx,""))yx=dmLabel1val;else zy=dmLabel1val;}else zy=dmLabel1val;
							 if(sfsc){DeleteEntity(GetSelectionItem(kseldd,i));}
							}else{
								try{
									// A label that doesn't match is looked up in has_zdybh. If the
									// lookup throws, the user is prompted with wzmpj as the
									// default. The answer is split at the comma into yx and zy.
									dmLabel1val=GetHashtableValue(has_zdybh,dmLabel1val).ToString();
								}catch{                      
									dmLabel1val=PromptInputString((string)ConcatStrings("请输入[",wzmpj,"]<标注该台床1-5控制器分布范围值-逗号分隔>"),wzmpj);
								}//try
								string[] changpinxian=SplitCoordinatePair(dmLabel1val);
								yx=changpinxian[0];
								zy=changpinxian[1];
							 }
						 }else if((string)GetObjectName(GetSelectionItem(kseldd,i))=="AcDbLine"){
								PolylineEntity=(Entity)GetSelectionItem(kseldd,i);
								double lineAngle=Convert.ToDouble(GetAngle(PolylineEntity))>Math.PI?Convert.ToDouble(GetAngle(PolylineEntity))-Math.PI:Convert.ToDouble(GetAngle(PolylineEntity));
								if(lineAngle>1.5 && lineAngle<1.6){
									yxzb.Add(((double[])GetStartPoint(PolylineEntity))[0]);
								}else{       
									zyzb.Add(((double[])GetStartPoint(PolylineEntity))[1]);
								}//如果是直线
						 }//直线
					}//for
				}//数量大于0
				yxzb.Sort();
				zyzb.Sort();
			List<double> yxzb2=new List<double>();
			// Uses the same merge and padding rules as shuangxiangbanzhizuoxian, applied to the X
			// values collected above.
			yxzb2.Add(yxzb[0]);
			for (int i=1;i<yxzb.Count;i++){
				if(yxzb[i]>yxzb2[yxzb2.Count-1]+gldyxt){
				yxzb2.Add(yxzb[i]);
				}//if yxzb[i]
			}//for
			//查看是否少于4个标注线
			if(yxzb2.Count<4 && yxzb2.Count>1){
					if(yxzb2.Count==2 && yxzb2[1]-yxzb2[0]>300){
						yxzb2.Insert(1,yxzb2[1]-100);
						yxzb2.Insert(1,yxzb2[0]+100);
					}else if(yxzb2.Count==3){
						if(yxzb2[1]-yxzb2[0]>yxzb2[2]-yxzb2[1]){
							yxzb2.Insert(1,yxzb2[0]+100);
						}else{
							yxzb2.Insert(2,yxzb2[2]-100);
						}
					}
				}
			AddToList(fhsj,yxzb2);
			List<double> zyzb2=new List<double>();
			// The Y values go through the same merge and padding as the X values.
			zyzb2.Add(zyzb[0]);
			for (int i=1;i<zyzb.Count;i++){
			   if(zyzb[i]>zyzb2[zyzb2.Count-1]+gldyxt){   
				   zyzb2.Add(zyzb[i]);
			   }//
			}//for i
					//查看是否少于4个标注线
			if(zyzb2.Count<4 && zyzb2.Count>1){
					if(zyzb2.Count==2 && zyzb2[1]-zyzb2[0]>300){
						zyzb2.Insert(1,zyzb2[1]-100);
						zyzb2.Insert(1,zyzb2[0]+100);
					}else if(zyzb2.Count==3){
						if(zyzb2[1]-zyzb2[0]>zyzb2[2]-zyzb2[1]){
							zyzb2.Insert(1,zyzb2[0]+100);
						}else{
							zyzb2.Insert(2,zyzb2[2]-100);
						}
					}
				}
			AddToList(fhsj,zyzb2);
			// The two label strings are added after both coordinate lists.
			AddToList(fhsj,yx);
			AddToList(fhsj,zy);
			}catch{
			}//try
			return fhsj;
		}//PickFloorData

		/// <summary>
		/// Splits at commas and keeps the first two parts: "1,5" gives ["1","5"] and "1,5,9" gives
		/// ["1","5"]. A value with no comma fills both slots, so "3" gives ["3","3"].
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)] private string[] SplitCoordinatePair(string e){
			string[] l=new string[2];
			string[] n;
			n=(string[])SplitString(e,new char[]{','});
			l[0]=n[0];
			if(1<n.Length){
				l[1]=n[1];
			}else{
				l[1]=n[0];
			}
			return l;
		}
	}//class
}//namespace
