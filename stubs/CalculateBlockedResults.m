% Stand-in for the experiment's own engine-side scoring function, which this project does not hold:
% the plainest score computed from its input, the mean of the responses.
function result = CalculateBlockedResults(azimuth, elevation, ear, gradientType, gradientWarping, monauralDelay, spectralContrast, amp, soundFiles, responses)
  result = mean(responses);
end
