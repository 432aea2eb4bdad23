(* ::Package:: *)

(* Regelungstechnik.m: the Mathematica package of the RegelungstechnikEditor simulator.
   The simulator loads it with Get["Regelungstechnik.m", Path -> {<program folder>}] before its
   commands, and calls the functions below on transfer functions f in the Laplace variable s:
   the inverse Laplace transform, the Nyquist and Bode plots, the root locus plots, and the root
   locus and stability figures of the "Formeln" tab. It needs a real Mathematica kernel.
   Angles are returned in radians; frequencies are circular frequencies. *)

(* --- helpers -------------------------------------------------------------------------------- *)

rtNumerator[f_, s_] := Numerator[Together[f]];
rtDenominator[f_, s_] := Denominator[Together[f]];

rtRoots[p_, s_] := If[FreeQ[p, s], {}, s /. NSolve[p == 0, s]];

rtPoles[f_, s_] := rtRoots[rtDenominator[f, s], s];
rtZeros[f_, s_] := rtRoots[rtNumerator[f, s], s];

rtPositiveReal[list_] := Select[Chop[N[list]], NumericQ[#] && Im[#] == 0 && # > 0 &];

(* The options a plot function knows, out of an option list with the simulator's own ones. *)
rtOptions[opts_, fn_] := Sequence @@ FilterRules[Flatten[{opts}], Options[fn]];

(* The x range of a PlotRange option, else the given default. *)
rtXRange[opts_, default_] := Module[{r = PlotRange /. Flatten[{opts}]},
  If[MatchQ[r, {{_?NumericQ, _?NumericQ}, ___}], r[[1]], default]];

(* The x and y ranges of a root locus PlotRange; an Automatic y range takes the x range. *)
rtPlaneRange[opts_] := Module[{r = PlotRange /. Flatten[{opts}], x, y},
  x = If[MatchQ[r, {{_?NumericQ, _?NumericQ}, ___}], r[[1]], {-10, 10}];
  y = If[MatchQ[r, {_, {_?NumericQ, _?NumericQ}, ___}], r[[2]], x];
  {x, y}];

(* The frequency response F(i w) for real w > 0. *)
rtResponse[f_, s_, w_] := f /. s -> I w;

(* --- time response ---------------------------------------------------------------------- *)

(* ILT[F, s, t]: the inverse Laplace transform of F(s), a function of t. *)
ILT[f_, s_, t_] := InverseLaplaceTransform[f, s, t];

(* --- Nyquist and Bode ----------------------------------------------------------------------- *)

(* Nyquist[F, s, w, n, {opts}]: the locus of F(i w) for w from 10^-4 to 10^6, n points a decade. *)
Nyquist[f_, s_, w_, n_, opts_List] := Module[{pts},
  pts = Table[With[{z = N[rtResponse[f, s, 10.^e]]}, {Re[z], Im[z]}], {e, -4, 6, 1/Max[n, 1]}];
  ListLinePlot[Select[pts, VectorQ[#, NumericQ] &], rtOptions[opts, ListLinePlot]]];

(* BodeAmplitude[F, s, w, n, {opts}]: the amplitude response in dB over a logarithmic w axis. *)
BodeAmplitude[f_, s_, w_, n_, opts_List] := Module[{range = rtXRange[opts, {10^-3, 10^4}]},
  LogLinearPlot[Evaluate[20 Log[10, Abs[rtResponse[f, s, w]]]], {w, range[[1]], range[[2]]},
    PlotPoints -> Max[n, 10], rtOptions[opts, LogLinearPlot]]];

(* BodePhase[F, s, w, n, {opts}]: the phase response in degrees over a logarithmic w axis. *)
BodePhase[f_, s_, w_, n_, opts_List] := Module[{range = rtXRange[opts, {10^-3, 10^4}]},
  LogLinearPlot[Evaluate[Arg[rtResponse[f, s, w]] 180/Pi], {w, range[[1]], range[[2]]},
    PlotPoints -> Max[n, 10], rtOptions[opts, LogLinearPlot]]];

(* Bode[F, s, w, n, {opts}]: amplitude (dB) and phase (degrees) in one diagram. *)
Bode[f_, s_, w_, n_, opts_List] := Module[{range = rtXRange[opts, {10^-3, 10^4}]},
  LogLinearPlot[Evaluate[{20 Log[10, Abs[rtResponse[f, s, w]]], Arg[rtResponse[f, s, w]] 180/Pi}],
    {w, range[[1]], range[[2]]}, PlotPoints -> Max[n, 10], rtOptions[opts, LogLinearPlot]]];

(* --- root locus plots ------------------------------------------------------------------------ *)

(* RootLocusPlot[F0, s, k, step, maxRec, opts]: the roots of 1 + k F0(s) = 0 for the gain k
   from 0 upwards, maxRec gains from 10^-3 to 10^4; poles (k = 0) as crosses, zeros as circles. *)
RootLocusPlot[f_, s_, k_, step_, maxRec_, opts___] := Module[{num, den, gains, pts},
  num = rtNumerator[f, s]; den = rtDenominator[f, s];
  gains = Join[{0}, 10.^Range[-3, 4, 7/Max[maxRec, 1]]];
  pts = Flatten[Table[{Re[#], Im[#]} & /@ rtRoots[den + g num, s], {g, gains}], 1];
  Show[ListPlot[pts, rtOptions[{opts}, ListPlot]],
    Graphics[{Text["\[Times]", {Re[#], Im[#]}] & /@ rtPoles[f, s],
              Text["\[SmallCircle]", {Re[#], Im[#]}] & /@ rtZeros[f, s]}]]];

(* |F0| and Arg[F0] over the s plane, as a surface or as contour lines. *)
rtSurface[plot_, value_, f_, s_, opts_] := Module[{r = rtPlaneRange[opts], x, y},
  plot[Evaluate[value[f /. s -> x + I y]], {x, r[[1, 1]], r[[1, 2]]}, {y, r[[2, 1]], r[[2, 2]]},
    rtOptions[opts, plot]]];

RootLocusPlot3DAmplitude[f_, s_, k_, step_, maxRec_, opts___] := rtSurface[Plot3D, Abs, f, s, {opts}];
RootLocusPlot3DPhase[f_, s_, k_, step_, maxRec_, opts___] := rtSurface[Plot3D, Arg, f, s, {opts}];
RootLocusPlotContourAmplitude[f_, s_, k_, step_, maxRec_, opts___] := rtSurface[ContourPlot, Abs, f, s, {opts}];
RootLocusPlotContourPhase[f_, s_, k_, step_, maxRec_, opts___] := rtSurface[ContourPlot, Arg, f, s, {opts}];

(* --- root locus figures --------------------------------------------------------------------- *)

PolstellenErmittlung[f_, s_] := rtPoles[f, s];

NullstellenErmittlung[f_, s_] := rtZeros[f, s];

(* Branching points: where the gain k = -1/F0(s) along the real axis has a stationary value. *)
VerzweigungsstellenErmittlung[f_, s_] := Module[{d},
  d = Numerator[Together[D[rtDenominator[f, s]/rtNumerator[f, s], s]]];
  Select[Chop[rtRoots[d, s]], Im[#] == 0 && Positive[-N[rtDenominator[f, s]/rtNumerator[f, s] /. s -> #]] &]];

(* Two branches meet at a branching point and leave it at +/- 90 degrees. *)
VerzweigungsstellenAustrittswinkelErmittlung[f_, s_] := {#, {Pi/2, -Pi/2}} & /@ VerzweigungsstellenErmittlung[f, s];

(* Centre of the asymptotes: (sum of the poles - sum of the zeros) / (number of poles - zeros). *)
WurzelschwerpunktErmittlung2[f_, s_] := Module[{p = rtPoles[f, s], z = rtZeros[f, s]},
  If[Length[p] > Length[z], Chop[(Total[p] - Total[z])/(Length[p] - Length[z])], {}]];

(* Slopes of the asymptotes: (2 l + 1) Pi / (n - m), l = 0 ... n - m - 1. *)
AsymptotenAnstiegswinkelErmittlung[f_, s_] := Module[{d = Length[rtPoles[f, s]] - Length[rtZeros[f, s]]},
  Table[(2 l + 1) Pi/d, {l, 0, d - 1}]];

(* Angle of departure at each pole: Pi - sum of the angles from the other poles + sum from the zeros. *)
PolstellenAustrittswinkelErmittlung[f_, s_] := Module[{p = rtPoles[f, s], z = rtZeros[f, s]},
  Table[{p[[i]], Mod[Pi - Total[Arg[p[[i]] - Delete[p, i]]] + Total[Arg[p[[i]] - z]], 2 Pi]}, {i, Length[p]}]];

(* Angle of arrival at each zero: Pi + sum of the angles from the poles - sum from the other zeros. *)
NullstellenEintrittswinkelErmittlung[f_, s_] := Module[{p = rtPoles[f, s], z = rtZeros[f, s]},
  Table[{z[[i]], Mod[Pi + Total[Arg[z[[i]] - p]] - Total[Arg[z[[i]] - Delete[z, i]]], 2 Pi]}, {i, Length[z]}]];

(* --- stability margins ------------------------------------------------------------------------ *)

(* Gain crossover: the w > 0 with |F0(i w)| = 1. *)
AmplitudenDurchtrittsKreisFrequenz[f_, s_, w_] :=
  rtPositiveReal[rtRoots[Numerator[Together[ComplexExpand[Abs[rtResponse[f, s, w]]^2] - 1]], w]];

(* Phase crossover: the w > 0 where F0(i w) lies on the negative real axis. *)
PhasenDurchtrittsKreisFrequenz[f_, s_, w_] :=
  Select[rtPositiveReal[rtRoots[Numerator[Together[ComplexExpand[Im[rtResponse[f, s, w]]]]], w]],
    N[Re[rtResponse[f, s, #]]] < 0 &];

(* Phase margin at each gain crossover: Pi + Arg[F0(i wD)]. *)
PhasenRand[f_, s_, w_] := Mod[Pi + Arg[N[rtResponse[f, s, #]]], 2 Pi] & /@ AmplitudenDurchtrittsKreisFrequenz[f, s, w];

(* Gain margin at each phase crossover: 1 / |F0(i wP)|. *)
AmplitudenRand[f_, s_, w_] := 1/Abs[N[rtResponse[f, s, #]]] & /@ PhasenDurchtrittsKreisFrequenz[f, s, w];
